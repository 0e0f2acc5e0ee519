''' <summary>
''' Builds the SQL text for reading, writing and change-detecting rows of the TrocaDeCheque table,
''' returning strings that the caller binds and executes. Rows are keyed by Cd_PessoaUsuaria
''' together with Cd_TrocaDeCheque. The update and delete statements match both keys exactly, while
''' the read builders take them as optional filters that are added only when non-zero. Three of the
''' read builders also return a BINARY_CHECKSUM(*) column, so successive reads of a row can be
''' compared.
''' </summary>
Friend Class TrocaDeChequeDALSQL

#Region "Consultar"

  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim colunas As New System.Text.StringBuilder
    Return colunas.ToString

  End Function

  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTrocaDeCheque As Integer = 0) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TrocaDeCheque.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TrocaDeCheque.Cd_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Dt_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Ic_Sincronizado,")
    colunas.AppendLine("       TrocaDeCheque.No_LancamentoCaixaGeral,")
    colunas.AppendLine("       TrocaDeCheque.No_RecebimentoCheque,")
    ' The checksum covers every stored column of the row, so an edit to any of them can show up as
    ' a different value on a later read.
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TrocaDeCheque")

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    ' A zero CdTrocaDeCheque counts as absent, so this query cannot target a row whose code is 0.
    If CdTrocaDeCheque <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_TrocaDeCheque=@CdTrocaDeCheque")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Produces the same text as _consultarSQLSelect with both keys required. The keys are ByRef but
  ''' never assigned here.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                         ByRef CdTrocaDeCheque As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TrocaDeCheque.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TrocaDeCheque.Cd_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Dt_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Ic_Sincronizado,")
    colunas.AppendLine("       TrocaDeCheque.No_LancamentoCaixaGeral,")
    colunas.AppendLine("       TrocaDeCheque.No_RecebimentoCheque,")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TrocaDeCheque")

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTrocaDeCheque <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_TrocaDeCheque=@CdTrocaDeCheque")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Returns the data columns without the checksum for the rows matching the non-zero keys. With
  ''' both keys at 0, every row is returned.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                          ByRef CdTrocaDeCheque As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       TrocaDeCheque.Cd_PessoaUsuaria,")
    colunas.AppendLine("       TrocaDeCheque.Cd_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Dt_TrocaDeCheque,")
    colunas.AppendLine("       TrocaDeCheque.Ic_Sincronizado,")
    colunas.AppendLine("       TrocaDeCheque.No_LancamentoCaixaGeral,")
    colunas.AppendLine("       TrocaDeCheque.No_RecebimentoCheque")
    colunas.AppendLine("FROM   TrocaDeCheque")

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTrocaDeCheque <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_TrocaDeCheque=@CdTrocaDeCheque")
    End If

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Selects only the checksum for matching rows. Comparing it with a No_CheckSum read earlier
  ''' through _obterSQLSelect shows whether the row changed in between.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                   ByRef CdTrocaDeCheque As Integer) As String

    Dim colunas As New System.Text.StringBuilder
    Dim possuiWhere As Boolean

    colunas.AppendLine("SELECT ")
    colunas.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    colunas.AppendLine("FROM   TrocaDeCheque")

    If CdPessoaUsuaria <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTrocaDeCheque <> 0 Then
      If Not possuiWhere Then
        colunas.AppendLine("WHERE    ")
        possuiWhere = True
      Else
        colunas.AppendLine("         And ")
      End If
      colunas.AppendLine("TrocaDeCheque.Cd_TrocaDeCheque=@CdTrocaDeCheque")
    End If

    Return colunas.ToString

  End Function

#End Region 'Consultar

#Region "Gravar"

  ''' <summary>
  ''' Both key columns are written explicitly, so the statement does not generate Cd_TrocaDeCheque
  ''' and the caller must bind it.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("INSERT INTO TrocaDeCheque")
    colunas.AppendLine("           (Cd_PessoaUsuaria")
    colunas.AppendLine("           ,Cd_TrocaDeCheque")
    colunas.AppendLine("           ,Dt_TrocaDeCheque")
    colunas.AppendLine("           ,Ic_Sincronizado")
    colunas.AppendLine("           ,No_LancamentoCaixaGeral")
    colunas.AppendLine("           ,No_RecebimentoCheque)")
    colunas.AppendLine("VALUES")
    colunas.AppendLine("           (@Cd_PessoaUsuaria")
    colunas.AppendLine("           ,@Cd_TrocaDeCheque")
    colunas.AppendLine("           ,@Dt_TrocaDeCheque")
    colunas.AppendLine("           ,@Ic_Sincronizado")
    colunas.AppendLine("           ,@No_LancamentoCaixaGeral")
    colunas.AppendLine("           ,@No_RecebimentoCheque)")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Sets the four non-key columns from parameters. Because the row is chosen by both keys, the
  ''' statement cannot change the key values themselves.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("Update TrocaDeCheque")
    ' Dt_TrocaDeCheque is overwritten too, so the caller must bind the current date even when only
    ' other fields changed.
    colunas.AppendLine("SET    Dt_TrocaDeCheque = @Dt_TrocaDeCheque")
    colunas.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    colunas.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
    colunas.AppendLine("      ,No_RecebimentoCheque = @No_RecebimentoCheque")
    colunas.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And Cd_TrocaDeCheque = @Cd_TrocaDeCheque")

    Return colunas.ToString

  End Function

  ''' <summary>
  ''' Both keys are required in the WHERE, so one call removes only the rows with that user and that
  ''' code.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim colunas As New System.Text.StringBuilder

    colunas.AppendLine("DELETE ")
    colunas.AppendLine("FROM   TrocaDeCheque")
    colunas.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    colunas.AppendLine("       And Cd_TrocaDeCheque = @Cd_TrocaDeCheque")

    Return colunas.ToString

  End Function

#End Region 'Gravar

End Class
