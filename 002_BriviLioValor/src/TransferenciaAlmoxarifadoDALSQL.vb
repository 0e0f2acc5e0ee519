Class TransferenciaAlmoxarifadoDALSQL


#Region " _consultarSQLSelectIdentificador "

  ''' <summary>
  ''' Returns one batch that reads the next transfer key and advances the counter in the same
  ''' transaction. The key is the current sequence number followed by Parametro.No_BD padded to two
  ''' digits.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String

    Dim SQL As New System.Text.StringBuilder

    ' The read and the increment share one transaction, so the lock taken by the select is held
    ' until the update has committed.
    SQL.AppendLine("BEGIN TRANSACTION")

    ' The value read is the counter before the increment. For example, No_Sequencial 57 and No_BD
    ' 3 give '57' + '0' + '3' = '5703', so the key is 5703. No_BD 12 needs no padding and gives
    ' 5712. The padding keeps the suffix two digits wide only for No_BD values 0 to 99. The
    ' concatenated digits must also fit the int range for the Convert to succeed.
    SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
    ' UPDLOCK with HOLDLOCK makes a second caller wait at this select until the first commits, so
    ' both callers cannot read the same No_Sequencial. The join to Parametro has no condition, so
    ' the batch returns one row for each Parametro row.
    SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TransferenciaAlmoxarifado'")

    ' This runs after the select, so the next call reads the incremented value.
    SQL.AppendLine("UPDATE SequenciadorGeral ")
    SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
    SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_TransferenciaAlmoxarifado'")
    SQL.AppendLine("COMMIT TRANSACTION")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLSelect "

  ''' <summary>
  ''' Builds a list query in which every argument left at its default adds no condition. If all
  ''' arguments are defaults, there is no WHERE and every joined row is returned. The inner joins
  ''' drop any transfer whose Funcionario, Pessoa or either Almoxarifado row is missing.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdAlmoxarifadoEntrada As Integer = 0, Optional ByVal CdAlmoxarifadoSaida As Integer = 0, Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTransferenciaAlmoxarifado As Integer = 0, Optional ByVal DtTransferenciaAlmoxarifadoInicial As Date = Nothing, Optional ByVal DtTransferenciaAlmoxarifadoFinal As Date = Nothing, Optional ByVal NmFuncionario As String = "", Optional ByVal IcSincronizado As Integer = Nothing) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_Funcionario,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Dt_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Ic_Sincronizado,")
    SQL.AppendLine("       Pessoa.Nm_Pessoa,")
    SQL.AppendLine("       AlmoxarifadoSaida.Nm_Almoxarifado As Nm_AlmoxarifadoSaida,")
    SQL.AppendLine("       AlmoxarifadoEntrada.Nm_Almoxarifado As Nm_AlmoxarifadoEntrada,")
    ' The checksum covers the columns of the whole joined row. A later _obterNoCheckSumSQLSelect
    ' for the same keys returns the same value unless one of those columns changed.
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaAlmoxarifado")
    SQL.AppendLine("       INNER JOIN Funcionario On Funcionario.Cd_Funcionario = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoSaida  On AlmoxarifadoSaida .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoEntrada   On AlmoxarifadoEntrada  .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada")


    ' Starts False. The first emitted condition writes WHERE and sets it, and each later condition
    ' is preceded by And instead.
    Dim Where As Boolean

    ' In Visual Basic an Integer compared with Nothing is compared with 0. Passing 0 therefore
    ' means "no filter", and a row cannot be filtered for the value 0.
    If CdAlmoxarifadoEntrada <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada=@CdAlmoxarifadoEntrada")
    End If

    If CdAlmoxarifadoSaida <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida=@CdAlmoxarifadoSaida")
    End If


    If CdFuncionario <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_Funcionario=@CdFuncionario")
    End If

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaAlmoxarifado <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
    End If
    ' The date range is applied only when both bounds are set. Both sides of And are evaluated,
    ' and if only one bound is given no date condition is added at all.
    If DtTransferenciaAlmoxarifadoInicial <> Nothing And DtTransferenciaAlmoxarifadoFinal <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      ' Between includes both bounds and compares the full stored date and time. A row later in
      ' the day than the time part of @DtTransferenciaAlmoxarifadoFinal falls outside the range.
      SQL.AppendLine("TransferenciaAlmoxarifado.Dt_TransferenciaAlmoxarifado Between @DtTransferenciaAlmoxarifadoInicial AND @DtTransferenciaAlmoxarifadoFinal")
    End If

    ' Visual Basic string comparison treats Nothing as equal to an empty string, so both skip the
    ' name filter.
    If NmFuncionario <> String.Empty Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      ' The SQL adds no wildcards. Any % in the bound @NmFuncionario value decides whether this is
      ' a partial match.
      SQL.AppendLine("Pessoa.Nm_Pessoa Like @NmFuncionario")

    End If
    ' IcSincronizado defaults to 0 like the other integers, so only nonzero values filter. Asking
    ' for Ic_Sincronizado = 0 adds no condition and returns every row.
    If IcSincronizado <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Ic_Sincronizado=@IcSincronizado")
    End If


    Return SQL.ToString

  End Function


#End Region

#Region " _ObterSQLSelect "

  ''' <summary>
  ''' Fetches a single transfer with the same columns and joins as _consultarSQLSelect. The
  ''' arguments are only tested and never assigned. A zero key adds no condition, so with both keys
  ''' zero the query returns all rows.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_Funcionario,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Dt_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Ic_Sincronizado,")
    SQL.AppendLine("       Pessoa.Nm_Pessoa,")
    SQL.AppendLine("       AlmoxarifadoSaida.Nm_Almoxarifado As Nm_AlmoxarifadoSaida,")
    SQL.AppendLine("       AlmoxarifadoEntrada.Nm_Almoxarifado As Nm_AlmoxarifadoEntrada,")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaAlmoxarifado")
    SQL.AppendLine("       INNER JOIN Funcionario On Funcionario.Cd_Funcionario = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoSaida  On AlmoxarifadoSaida .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoEntrada   On AlmoxarifadoEntrada  .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaAlmoxarifado <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
    End If

    Return SQL.ToString

  End Function

#End Region

#Region " _ExisteSQLSelect "

  ''' <summary>
  ''' Checks for a transfer row without joins or checksum. A transfer is found even when its
  ''' Funcionario, Pessoa or Almoxarifado rows are absent, whereas _obterSQLSelect would return
  ''' nothing for it.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_Funcionario,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_PessoaUsuaria,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Dt_TransferenciaAlmoxarifado,")
    SQL.AppendLine("       TransferenciaAlmoxarifado.Ic_Sincronizado")
    SQL.AppendLine("FROM   TransferenciaAlmoxarifado")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaAlmoxarifado <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
    End If

    Return SQL.ToString

  End Function

#End Region

#Region " _obterNoCheckSumSQLSelect "

  ''' <summary>
  ''' Returns only the checksum, using the same joins as _consultarSQLSelect and _obterSQLSelect.
  ''' The value can be compared with the No_CheckSum read earlier to see whether the row changed
  ''' since then.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdTransferenciaAlmoxarifado As Integer) As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("SELECT ")
    SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    SQL.AppendLine("FROM   TransferenciaAlmoxarifado")
    SQL.AppendLine("       INNER JOIN Funcionario On Funcionario.Cd_Funcionario = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa  = TransferenciaAlmoxarifado.Cd_Funcionario")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoSaida  On AlmoxarifadoSaida .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoSaida")
    SQL.AppendLine("       INNER JOIN Almoxarifado As AlmoxarifadoEntrada   On AlmoxarifadoEntrada  .Cd_Almoxarifado = TransferenciaAlmoxarifado.Cd_AlmoxarifadoEntrada")

    Dim Where As Boolean

    If CdPessoaUsuaria <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If

    If CdTransferenciaAlmoxarifado <> Nothing Then
      If Not Where Then
        SQL.AppendLine("WHERE    ")
        Where = True
      Else
        SQL.AppendLine("         And ")
      End If
      SQL.AppendLine("TransferenciaAlmoxarifado.Cd_TransferenciaAlmoxarifado=@CdTransferenciaAlmoxarifado")
    End If

    Return SQL.ToString
  End Function

#End Region

#Region " _consultarSQLInsert "

  Friend Shared Function _consultarSQLInsert() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("INSERT INTO TransferenciaAlmoxarifado")
    SQL.AppendLine("           (Cd_AlmoxarifadoEntrada")
    SQL.AppendLine("           ,Cd_AlmoxarifadoSaida")
    SQL.AppendLine("           ,Cd_Funcionario")
    SQL.AppendLine("           ,Cd_PessoaUsuaria")
    SQL.AppendLine("           ,Cd_TransferenciaAlmoxarifado")
    SQL.AppendLine("           ,Dt_TransferenciaAlmoxarifado")
    SQL.AppendLine("           ,Ic_Sincronizado)")
    SQL.AppendLine("VALUES")
    SQL.AppendLine("           (@Cd_AlmoxarifadoEntrada")
    SQL.AppendLine("           ,@Cd_AlmoxarifadoSaida")
    SQL.AppendLine("           ,@Cd_Funcionario")
    SQL.AppendLine("           ,@Cd_PessoaUsuaria")
    SQL.AppendLine("           ,@Cd_TransferenciaAlmoxarifado")
    SQL.AppendLine("           ,@Dt_TransferenciaAlmoxarifado")
    SQL.AppendLine("           ,@Ic_Sincronizado)")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLUpdate "

  ''' <summary>
  ''' The two key columns are matched in WHERE and never set. A transfer therefore cannot be moved
  ''' to another key through this statement. A pair with no matching row updates nothing without
  ''' raising an error.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("Update TransferenciaAlmoxarifado")
    SQL.AppendLine("SET    Cd_AlmoxarifadoEntrada = @Cd_AlmoxarifadoEntrada")
    SQL.AppendLine("      ,Cd_AlmoxarifadoSaida = @Cd_AlmoxarifadoSaida")
    SQL.AppendLine("      ,Cd_Funcionario = @Cd_Funcionario")
    SQL.AppendLine("      ,Dt_TransferenciaAlmoxarifado = @Dt_TransferenciaAlmoxarifado")
    SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Cd_TransferenciaAlmoxarifado = @Cd_TransferenciaAlmoxarifado")

    Return SQL.ToString

  End Function

#End Region

#Region " _consultarSQLDelete "

  ''' <summary>
  ''' Removes at most the one row matching the key pair, provided the pair is unique in the table.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String

    Dim SQL As New System.Text.StringBuilder

    SQL.AppendLine("DELETE ")
    SQL.AppendLine("FROM   TransferenciaAlmoxarifado")
    SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    SQL.AppendLine("       And Cd_TransferenciaAlmoxarifado = @Cd_TransferenciaAlmoxarifado")

    Return SQL.ToString

  End Function

#End Region

End Class
