' Builds the SQL text for the AndamentoFechamentoDiario table, whose rows are keyed by
' Cd_PessoaUsuaria and No_Sequencia and carry a Ds_Evento text. The select builders add a WHERE
' condition only for non-zero arguments, joined with And, and use underscore-free parameter names.
' The INSERT, UPDATE and DELETE use the underscored @Cd_PessoaUsuaria and @No_Sequencia instead.
' No code here generates No_Sequencia, so each insert takes its value from the caller.
Imports System.Text

Friend Class AndamentoFechamentoDiarioDALSQL

#Region "Sobrecarga"

#Region "Identificador"

  ''' <summary>
  ''' The builder is never written to, so this returns an empty string and no identifier statement
  ''' is produced for this table.
  ''' </summary>
  Friend Shared Function _consultarSQLSelectIdentificador() As String
    Dim strCmd As New StringBuilder
    '
    'Não sobrescrito
    '
    Return strCmd.ToString
  End Function

#End Region

#Region "Consultas"

  ''' <summary>
  ''' Applies optional filters on user and sequence number, where a 0 argument adds no condition.
  ''' Asking for No_Sequencia 0 therefore returns all of that user's rows, and with both arguments
  ''' at 0 the whole table comes back. For example, CdPessoaUsuaria 7 with NoSequencia 0 gives
  ''' "WHERE" followed only by the Cd_PessoaUsuaria condition.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                           , Optional ByVal NoSequencia As Integer = 0 _
                                             ) As String
    Dim strCmd As New StringBuilder
    Dim Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Ds_Evento,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.No_Sequencia,")
    ' Folds all columns of the row into one number, the same value _obterNoCheckSumSQLSelect reads
    ' on its own.
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AndamentoFechamentoDiario")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    ' As the second block, this takes the And branch whenever the user filter has already been
    ' written.
    If NoSequencia <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.No_Sequencia=@NoSequencia")
    End If
    '
    'Não sobrescrito
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Looks up rows by key with the checksum column. The ByRef arguments are only read, and either
  ''' key part at 0 drops out of the filter.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                       , ByRef NoSequencia As Integer _
                                        ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Ds_Evento,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.No_Sequencia,")
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AndamentoFechamentoDiario")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If NoSequencia <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.No_Sequencia=@NoSequencia")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Same filter as _obterSQLSelect but leaves out No_CheckSum, so the last listed column has no
  ''' trailing comma.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                        , ByRef NoSequencia As Integer _
                                         ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Cd_PessoaUsuaria,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.Ds_Evento,")
    strCmd.AppendLine("       AndamentoFechamentoDiario.No_Sequencia")
    strCmd.AppendLine("FROM   AndamentoFechamentoDiario")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If NoSequencia <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.No_Sequencia=@NoSequencia")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Returns just the checksum for the matching rows. It can be compared with a No_CheckSum read
  ''' earlier without fetching Ds_Evento.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                                 , ByRef NoSequencia As Integer _
                                                  ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AndamentoFechamentoDiario")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If NoSequencia <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AndamentoFechamentoDiario.No_Sequencia=@NoSequencia")
    End If
    '
    Return strCmd.ToString
  End Function

#End Region

#Region "CRUD"

  ''' <summary>
  ''' Writes all three columns. No_Sequencia comes from the caller, since nothing in the statement
  ''' numbers the events.
  ''' </summary>
  Friend Shared Function _consultarSQLInsert() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("INSERT INTO AndamentoFechamentoDiario")
    strCmd.AppendLine("           (Cd_PessoaUsuaria")
    strCmd.AppendLine("           ,Ds_Evento")
    strCmd.AppendLine("           ,No_Sequencia)")
    strCmd.AppendLine("VALUES")
    strCmd.AppendLine("           (@Cd_PessoaUsuaria")
    strCmd.AppendLine("           ,@Ds_Evento")
    strCmd.AppendLine("           ,@No_Sequencia)")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Only Ds_Evento can change. The row is picked by both key parts, each matched literally even
  ''' when 0.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("Update AndamentoFechamentoDiario")
    strCmd.AppendLine("SET    Ds_Evento = @Ds_Evento")
    strCmd.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strCmd.AppendLine("       And No_Sequencia = @No_Sequencia")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Removes only rows matching both key values.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("DELETE ")
    strCmd.AppendLine("FROM   AndamentoFechamentoDiario")
    strCmd.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strCmd.AppendLine("       And No_Sequencia = @No_Sequencia")
    '
    Return strCmd.ToString
  End Function

#End Region

#End Region

End Class
