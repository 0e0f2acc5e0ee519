Friend Class LacreBombaDALSQL

#Region "SQL's"


#Region "Cd_LacreBombaidentificador"

  ''' <summary>
  ''' Returns two statements in one transaction, the SELECT holding an update lock on the counter
  ''' row. The SELECT reads the counter before the UPDATE advances
  ''' it, so the caller gets the value from before the increment. If No_Sequencial is 41, the
  ''' result set holds 41 and the stored counter becomes 42. If SequenciadorGeral has no
  ''' 'Cd_LacreBomba' row, the SELECT returns nothing and the UPDATE changes nothing.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("BEGIN TRANSACTION")
    SQL.AppendLine("Select No_Sequencial")
    ' UPDLOCK makes a second caller's locking SELECT on the same row wait until this transaction
    ' commits, and HOLDLOCK keeps the lock for the whole transaction, so two concurrent callers
    ' cannot read the same No_Sequencial.
    SQL.AppendLine("FROM   SequenciadorGeral WITH (UPDLOCK, HOLDLOCK)")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_LacreBomba'")
    SQL.AppendLine("UPDATE SequenciadorGeral ")
    SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_LacreBomba'")
    SQL.AppendLine("COMMIT TRANSACTION")

    Return SQL.ToString

  End Function

#End Region

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdBomba As Integer = Nothing _
                                             , Optional ByVal CdLacreBomba As Integer = Nothing _
                                             , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                             , Optional ByVal DsLacreBomba As String = "" _
                                             ) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacreBomba.Cd_Bomba,")
    SQL.AppendLine("       LacreBomba.Cd_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacreBomba.Ds_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Dt_AplicacaoLacreBomba,")
    SQL.AppendLine("       LacreBomba.Ic_Sincronizado,")
    ' BINARY_CHECKSUM(*) is computed over every column of the row, not only the ones listed, so a
    ' change in any column alters No_CheckSum.
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacreBomba")

    ' Starts False; the checks below compare it with Nothing, which for a Boolean means False, so
    ' the first active filter writes WHERE and sets it, and each later one writes And.
    Dim EhPrimeiro As Boolean

    If CdBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_Bomba=@CdBomba")
    End If

    If CdLacreBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_LacreBomba=@CdLacreBomba")
    End If

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If DsLacreBomba <> String.Empty Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Ds_LacreBomba = @DsLacreBomba")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Same filters as _consultarSQLSelect without the description; the ByRef arguments are only
  ''' read, and only whether they are non-zero matters, since their values never go into the text.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacreBomba.Cd_Bomba,")
    SQL.AppendLine("       LacreBomba.Cd_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacreBomba.Ds_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Dt_AplicacaoLacreBomba,")
    SQL.AppendLine("       LacreBomba.Ic_Sincronizado,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacreBomba")

    Dim EhPrimeiro As Boolean

    If CdBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_Bomba=@CdBomba")
    End If

    If CdLacreBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_LacreBomba=@CdLacreBomba")
    End If

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Returns the row columns without No_CheckSum; with all three keys non-zero the condition
  ''' targets one key combination, so any returned row means it exists.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       LacreBomba.Cd_PessoaUsuaria,")
    SQL.AppendLine("       LacreBomba.Cd_Bomba,")
    SQL.AppendLine("       LacreBomba.Cd_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Ds_LacreBomba,")
    SQL.AppendLine("       LacreBomba.Dt_AplicacaoLacreBomba,")
    SQL.AppendLine("       LacreBomba.Ic_Sincronizado")
    SQL.AppendLine("FROM   LacreBomba")

    Dim EhPrimeiro As Boolean

    If CdBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_Bomba=@CdBomba")
    End If

    If CdLacreBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_LacreBomba=@CdLacreBomba")
    End If

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Returns only the whole-row checksum for the filtered rows, so a caller can compare it with a
  ''' No_CheckSum read earlier to see whether the row changed in between.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   LacreBomba")

    Dim EhPrimeiro As Boolean

    If CdBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_Bomba=@CdBomba")
    End If

    If CdLacreBomba <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_LacreBomba=@CdLacreBomba")
    End If

    If CdPessoaUsuaria <> Nothing Then
       If EhPrimeiro = Nothing Then
          SQL.AppendLine("WHERE    ")
          EhPrimeiro = True
       Else
          SQL.AppendLine("         And ")
       End If
SQL.AppendLine("LacreBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If


    Return SQL.ToString

  End Function

#Region "Insert"

  ''' <summary>
  ''' No_CheckSumPAF is not in the column list, so the record checksum for a new row is stored only
  ''' by the separate PAF record update below.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("INSERT INTO LacreBomba")
    SQL.AppendLine("           (Cd_Bomba")
    SQL.AppendLine("           ,Cd_LacreBomba")
    SQL.AppendLine("           ,Cd_PessoaUsuaria")
    SQL.AppendLine("           ,Ds_LacreBomba")
    SQL.AppendLine("           ,Dt_AplicacaoLacreBomba")
    SQL.AppendLine("           ,Ic_Sincronizado)")
    SQL.AppendLine("VALUES")
    SQL.AppendLine("           (@Cd_Bomba")
    SQL.AppendLine("           ,@Cd_LacreBomba")
    SQL.AppendLine("           ,@Cd_PessoaUsuaria")
    SQL.AppendLine("           ,@Ds_LacreBomba")
    SQL.AppendLine("           ,@Dt_AplicacaoLacreBomba")
    SQL.AppendLine("           ,@Ic_Sincronizado)")

    Return SQL.ToString

  End Function

#End Region

#Region "Update"

  ''' <summary>
  ''' The three key columns appear only in WHERE, so a key cannot be changed here; changing the
  ''' description, date or flag leaves No_CheckSumPAF stale until the record checksum update runs
  ''' again.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("Update LacreBomba")
    SQL.AppendLine("SET    Ds_LacreBomba = @Ds_LacreBomba")
    SQL.AppendLine("      ,Dt_AplicacaoLacreBomba = @Dt_AplicacaoLacreBomba")
    SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
    SQL.AppendLine("       And Cd_LacreBomba = @Cd_LacreBomba")
    SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return SQL.ToString

  End Function

#End Region

#Region "Delete"

  ''' <summary>
  ''' Deleting a row lowers Count(*), so the table validation returns a negative difference until
  ''' the table checksum update runs again; for example, 10 stored and 9 rows left gives -1.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("DELETE ")
    SQL.AppendLine("FROM   LacreBomba")
    SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
    SQL.AppendLine("       And Cd_LacreBomba = @Cd_LacreBomba")
    SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return SQL.ToString

  End Function

#End Region

  Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("Update LacreBomba")
    ' The checksum mixes a fixed literal with only Ds_LacreBomba, Dt_AplicacaoLacreBomba and
    ' Ic_Sincronizado, leaving the key columns out. The identical expression must be kept in
    ' _selectValidarCheckSumDeRegistroPAFSQL, or validation stops returning 0 for unchanged rows.
    SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_LacreBomba")
    SQL.AppendLine("      ,Dt_AplicacaoLacreBomba")
    SQL.AppendLine("      ,Ic_Sincronizado)")
    SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
    SQL.AppendLine("       And Cd_LacreBomba = @Cd_LacreBomba")
    SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return SQL.ToString

  End Function

  Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

    Dim SQL As New Text.StringBuilder

    SQL.AppendLine("UPDATE CheckSumTabela")
    ' Stores the current row count, not a content hash, in the 'LacreBomba' row of CheckSumTabela;
    ' if that row is missing, nothing is updated.
    SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LacreBomba)")
    SQL.AppendLine("WHERE  Nm_Tabela = 'LacreBomba'")

    Return SQL.ToString

  End Function

  Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

    Dim SQL As New Text.StringBuilder

    ' Returns current count minus stored count as Qt_DiferencaCheckSum: with 12 rows and 10 stored
    ' the result is 2, and 0 means the count matches the last table update. If CheckSumTabela has
    ' no 'LacreBomba' row, the subquery is NULL and so is the result.
    SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
    SQL.AppendLine("                             FROM   CheckSumTabela")
    SQL.AppendLine("                            WHERE  Nm_Tabela = 'LacreBomba') As Qt_DiferencaCheckSum")
    SQL.AppendLine("FROM   LacreBomba")

    Return SQL.ToString

  End Function

  Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

    Dim SQL As New Text.StringBuilder

    ' Returns the stored checksum minus the recomputed one for the keyed row, which is 0 when the
    ' three covered columns still match what was hashed at the last record update. The result
    ' column has no name, and no row comes back if the keys match nothing.
    SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_LacreBomba")
    SQL.AppendLine("      ,Dt_AplicacaoLacreBomba")
    SQL.AppendLine("      ,Ic_Sincronizado)")
    SQL.AppendLine("FROM   LacreBomba")
    SQL.AppendLine("WHERE  Cd_Bomba = @Cd_Bomba")
    SQL.AppendLine("       And Cd_LacreBomba = @Cd_LacreBomba")
    SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

    Return SQL.ToString

  End Function


#End Region

End Class
