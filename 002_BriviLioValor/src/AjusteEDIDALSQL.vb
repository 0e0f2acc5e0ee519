' Builds the SQL text for reading, checking, inserting, updating and deleting rows of the
' AjusteEDI table. Every function is Shared and only returns a string, so nothing runs against the
' database here. The select builders share one pattern: a fixed column list, then a WHERE clause
' that grows one condition at a time, where a zero or blank argument means "no filter". The
' Cd_PessoaUsuaria, Id_AjusteEDI and Id_ResumoEletronicoCartaoEDI trio acts as the row key in the
' key-based selects, the UPDATE and the DELETE. Filter parameters are named without underscores
' (@IdAjusteEDI), while the write statements use underscored names (@Id_AjusteEDI), so whoever
' binds values must match each form.
Imports System.Text

Friend Class AjusteEDIDALSQL

#Region "Sobrecarga"

#Region "Identificador"

  ''' <summary>
  ''' The builder is never written to, so this returns an empty string. Unlike AlmoxarifadoDALSQL,
  ''' no identifier-generating statement is produced for this table.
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
  ''' Builds a filtered SELECT over AjusteEDI from any mix of optional criteria. A criterion left at
  ''' its default (0, blank text or an unset date) adds nothing, and the rest are joined with And.
  ''' Because 0 means "ignore", a search for a zero value such as VlAjusteEDI = 0 simply drops that
  ''' condition. With no criteria at all the statement has no WHERE and returns the whole table.
  ''' </summary>
  Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0 _
                                           , Optional ByVal DsNumeroCartao As String = "" _
                                           , Optional ByVal DtPagamentoOriginalInicial As DateTime = Nothing _
                                           , Optional ByVal DtPagamentoOriginalFinal As DateTime = Nothing _
                                           , Optional ByVal DtSolicitacaoCancelamentoInicial As DateTime = Nothing _
                                           , Optional ByVal DtSolicitacaoCancelamentoFinal As DateTime = Nothing _
                                           , Optional ByVal DtTransacaoOriginalInicial As DateTime = Nothing _
                                           , Optional ByVal DtTransacaoOriginalFinal As DateTime = Nothing _
                                           , Optional ByVal IdAjusteEDI As Integer = 0 _
                                           , Optional ByVal IdResumoEletronicoCartaoEDI As Integer = 0 _
                                           , Optional ByVal NoResumoDeVendaOriginal As Integer = 0 _
                                           , Optional ByVal NoTipoAjusteEDI As Integer = 0 _
                                           , Optional ByVal VlAjusteEDI As Decimal = 0 _
                                             ) As String
    Dim strCmd As New StringBuilder
    ' Tracks whether WHERE has been written yet. It starts False, so the first active criterion
    ' emits WHERE and every later one emits And. Each keyword and condition goes on its own line.
    ' For example, CdPessoaUsuaria = 5 with VlAjusteEDI = 10.5 gives "FROM AjusteEDI", "WHERE",
    ' the Cd_PessoaUsuaria condition, "And", then the Vl_AjusteEDI condition.
    Dim Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Id_ResumoEletronicoCartaoEDI,")
    strCmd.AppendLine("       Id_AjusteEDI,")
    strCmd.AppendLine("       Ds_NumeroDocumento,")
    strCmd.AppendLine("       Vl_AjusteEDI,")
    strCmd.AppendLine("       No_TipoAjusteEDI,")
    strCmd.AppendLine("       Ds_TipoAjusteEDI,")
    strCmd.AppendLine("       Dt_SolicitacaoCancelamento,")
    strCmd.AppendLine("       Ds_NumeroCartao,")
    strCmd.AppendLine("       No_ResumoDeVendaOriginal,")
    strCmd.AppendLine("       Ds_ComprovanteVendaOriginal,")
    strCmd.AppendLine("       Dt_TransacaoOriginal,")
    strCmd.AppendLine("       Ds_Terminal,")
    strCmd.AppendLine("       Dt_PagamentoOriginal,")
    strCmd.AppendLine("       No_LanCcBancaria,")
    strCmd.AppendLine("       Ic_Sincronizado,")
    ' BINARY_CHECKSUM(*) folds every column of the row into one integer. It is returned as
    ' No_CheckSum so it can be compared with the value _obterNoCheckSumSQLSelect reads for the
    ' same key.
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AjusteEDI")
    ' Each condition block keeps this test-then-set shape. Appending a condition without going
    ' through Primeira would leave it with no WHERE before it, or put a second WHERE into the
    ' statement.
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    ' Trim is called on the argument, so it must not be Nothing. A blank or whitespace-only value
    ' skips the filter.
    If DsNumeroCartao.Trim <> "" Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      ' Only the column is upper-cased. The bound value is used as given, with no wildcards or
      ' upper-casing added here, so the caller supplies the LIKE pattern.
      strCmd.AppendLine("Upper(AjusteEDI.Ds_NumeroCartao) Like @DsNumeroCartao")
    End If
    ' A date range applies only when both bounds are set. An unset DateTime equals Nothing
    ' (DateTime.MinValue), so supplying just one bound, or passing MinValue, drops the whole
    ' range. Between includes both ends.
    If (DtPagamentoOriginalInicial <> Nothing And DtPagamentoOriginalFinal <> Nothing) Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Dt_PagamentoOriginal Between @DtPagamentoOriginalInicial AND @DtPagamentoOriginalFinal")
    End If
    If (DtSolicitacaoCancelamentoInicial <> Nothing And DtSolicitacaoCancelamentoFinal <> Nothing) Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Dt_SolicitacaoCancelamento Between @DtSolicitacaoCancelamentoInicial AND @DtSolicitacaoCancelamentoFinal")
    End If
    If (DtTransacaoOriginalInicial <> Nothing And DtTransacaoOriginalFinal <> Nothing) Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Dt_TransacaoOriginal Between @DtTransacaoOriginalInicial AND @DtTransacaoOriginalFinal")
    End If
    If IdAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_AjusteEDI=@IdAjusteEDI")
    End If
    If IdResumoEletronicoCartaoEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
    End If
    If NoResumoDeVendaOriginal <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.No_ResumoDeVendaOriginal=@NoResumoDeVendaOriginal")
    End If
    If NoTipoAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.No_TipoAjusteEDI=@NoTipoAjusteEDI")
    End If
    ' A Decimal of 0.00 also compares equal to 0 and so counts as unset.
    If VlAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Vl_AjusteEDI=@VlAjusteEDI")
    End If
    '
    'Não sobrescrito
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Builds the key lookup with the same column list and checksum as _consultarSQLSelect. The ByRef
  ''' arguments are only read. Any key part left at 0 is omitted from the WHERE, so passing only
  ''' CdPessoaUsuaria matches all of that user's adjustments, and passing all zeros matches every
  ''' row.
  ''' </summary>
  Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                       , ByRef IdAjusteEDI As Integer _
                                       , ByRef IdResumoEletronicoCartaoEDI As Integer _
                                        ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Id_ResumoEletronicoCartaoEDI,")
    strCmd.AppendLine("       Id_AjusteEDI,")
    strCmd.AppendLine("       Ds_NumeroDocumento,")
    strCmd.AppendLine("       Vl_AjusteEDI,")
    strCmd.AppendLine("       No_TipoAjusteEDI,")
    strCmd.AppendLine("       Ds_TipoAjusteEDI,")
    strCmd.AppendLine("       Dt_SolicitacaoCancelamento,")
    strCmd.AppendLine("       Ds_NumeroCartao,")
    strCmd.AppendLine("       No_ResumoDeVendaOriginal,")
    strCmd.AppendLine("       Ds_ComprovanteVendaOriginal,")
    strCmd.AppendLine("       Dt_TransacaoOriginal,")
    strCmd.AppendLine("       Ds_Terminal,")
    strCmd.AppendLine("       Dt_PagamentoOriginal,")
    strCmd.AppendLine("       No_LanCcBancaria,")
    strCmd.AppendLine("       Ic_Sincronizado,")
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AjusteEDI")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If IdAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_AjusteEDI=@IdAjusteEDI")
    End If
    If IdResumoEletronicoCartaoEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Uses the same key filtering as _obterSQLSelect but leaves out No_CheckSum, so the statement
  ''' fetches only the stored values.
  ''' </summary>
  Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                        , ByRef IdAjusteEDI As Integer _
                                        , ByRef IdResumoEletronicoCartaoEDI As Integer _
                                         ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    strCmd.AppendLine("       Cd_PessoaUsuaria,")
    strCmd.AppendLine("       Id_ResumoEletronicoCartaoEDI,")
    strCmd.AppendLine("       Id_AjusteEDI,")
    strCmd.AppendLine("       Ds_NumeroDocumento,")
    strCmd.AppendLine("       Vl_AjusteEDI,")
    strCmd.AppendLine("       No_TipoAjusteEDI,")
    strCmd.AppendLine("       Ds_TipoAjusteEDI,")
    strCmd.AppendLine("       Dt_SolicitacaoCancelamento,")
    strCmd.AppendLine("       Ds_NumeroCartao,")
    strCmd.AppendLine("       No_ResumoDeVendaOriginal,")
    strCmd.AppendLine("       Ds_ComprovanteVendaOriginal,")
    strCmd.AppendLine("       Dt_TransacaoOriginal,")
    strCmd.AppendLine("       Ds_Terminal,")
    strCmd.AppendLine("       Dt_PagamentoOriginal,")
    strCmd.AppendLine("       No_LanCcBancaria,")
    ' No trailing comma here because this is the last column. Adding a column below needs a comma
    ' on this line.
    strCmd.AppendLine("       Ic_Sincronizado")
    strCmd.AppendLine("FROM   AjusteEDI")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If IdAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_AjusteEDI=@IdAjusteEDI")
    End If
    If IdResumoEletronicoCartaoEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
    End If
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Returns only BINARY_CHECKSUM(*) for the rows matching the given keys, one value per matching
  ''' row. The key part filters follow the same skip-on-zero rule as the other select builders.
  ''' </summary>
  Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer _
                                                 , ByRef IdAjusteEDI As Integer _
                                                 , ByRef IdResumoEletronicoCartaoEDI As Integer _
                                                  ) As String
    '
    'Sobrescreva a partir daqui
    '
    Dim strCmd As New StringBuilder(), Primeira As Boolean
    '
    strCmd.AppendLine("SELECT ")
    ' The checksum covers all table columns, the same set the full selects hash. For an unchanged
    ' row the two values agree.
    strCmd.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
    strCmd.AppendLine("FROM   AjusteEDI")
    If CdPessoaUsuaria <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Cd_PessoaUsuaria=@CdPessoaUsuaria")
    End If
    If IdAjusteEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_AjusteEDI=@IdAjusteEDI")
    End If
    If IdResumoEletronicoCartaoEDI <> 0 Then
      If Not Primeira Then
        strCmd.AppendLine("WHERE    ")
        Primeira = True
      Else
        strCmd.AppendLine("         And ")
      End If
      strCmd.AppendLine("AjusteEDI.Id_ResumoEletronicoCartaoEDI=@IdResumoEletronicoCartaoEDI")
    End If
    '
    Return strCmd.ToString
  End Function

#End Region

#Region "CRUD"

  Friend Shared Function _consultarSQLInsert() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("INSERT INTO AjusteEDI")
    strCmd.AppendLine("          (Cd_PessoaUsuaria")
    strCmd.AppendLine("          ,Id_ResumoEletronicoCartaoEDI")
    strCmd.AppendLine("          ,Id_AjusteEDI")
    strCmd.AppendLine("          ,Ds_NumeroDocumento")
    strCmd.AppendLine("          ,Vl_AjusteEDI")
    strCmd.AppendLine("          ,No_TipoAjusteEDI")
    strCmd.AppendLine("          ,Ds_TipoAjusteEDI")
    strCmd.AppendLine("          ,Dt_SolicitacaoCancelamento")
    strCmd.AppendLine("          ,Ds_NumeroCartao")
    strCmd.AppendLine("          ,No_ResumoDeVendaOriginal")
    strCmd.AppendLine("          ,Ds_ComprovanteVendaOriginal")
    strCmd.AppendLine("          ,Dt_TransacaoOriginal")
    strCmd.AppendLine("          ,Ds_Terminal")
    strCmd.AppendLine("          ,Dt_PagamentoOriginal")
    strCmd.AppendLine("          ,No_LanCcBancaria")
    strCmd.AppendLine("          ,Ic_Sincronizado)")
    strCmd.AppendLine("VALUES")
    strCmd.AppendLine("          (@Cd_PessoaUsuaria")
    strCmd.AppendLine("          ,@Id_ResumoEletronicoCartaoEDI")
    strCmd.AppendLine("          ,@Id_AjusteEDI")
    strCmd.AppendLine("          ,@Ds_NumeroDocumento")
    strCmd.AppendLine("          ,@Vl_AjusteEDI")
    strCmd.AppendLine("          ,@No_TipoAjusteEDI")
    strCmd.AppendLine("          ,@Ds_TipoAjusteEDI")
    strCmd.AppendLine("          ,@Dt_SolicitacaoCancelamento")
    strCmd.AppendLine("          ,@Ds_NumeroCartao")
    strCmd.AppendLine("          ,@No_ResumoDeVendaOriginal")
    strCmd.AppendLine("          ,@Ds_ComprovanteVendaOriginal")
    strCmd.AppendLine("          ,@Dt_TransacaoOriginal")
    strCmd.AppendLine("          ,@Ds_Terminal")
    strCmd.AppendLine("          ,@Dt_PagamentoOriginal")
    strCmd.AppendLine("          ,@No_LanCcBancaria")
    strCmd.AppendLine("          ,@Ic_Sincronizado)")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Rewrites every non-key column of the row chosen by the full three-part key. The key columns
  ''' are not in the SET list, so this statement cannot change them.
  ''' </summary>
  Friend Shared Function _consultarSQLUpdate() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("Update AjusteEDI")
    strCmd.AppendLine("Set    Ds_NumeroDocumento =@Ds_NumeroDocumento")
    strCmd.AppendLine("      ,Vl_AjusteEDI =@Vl_AjusteEDI")
    strCmd.AppendLine("      ,No_TipoAjusteEDI =@No_TipoAjusteEDI")
    strCmd.AppendLine("      ,Ds_TipoAjusteEDI =@Ds_TipoAjusteEDI")
    strCmd.AppendLine("      ,Dt_SolicitacaoCancelamento =@Dt_SolicitacaoCancelamento")
    strCmd.AppendLine("      ,Ds_NumeroCartao =@Ds_NumeroCartao")
    strCmd.AppendLine("      ,No_ResumoDeVendaOriginal =@No_ResumoDeVendaOriginal")
    strCmd.AppendLine("      ,Ds_ComprovanteVendaOriginal =@Ds_ComprovanteVendaOriginal")
    strCmd.AppendLine("      ,Dt_TransacaoOriginal =@Dt_TransacaoOriginal")
    strCmd.AppendLine("      ,Ds_Terminal =@Ds_Terminal")
    strCmd.AppendLine("      ,Dt_PagamentoOriginal =@Dt_PagamentoOriginal")
    strCmd.AppendLine("      ,No_LanCcBancaria =@No_LanCcBancaria")
    strCmd.AppendLine("      ,Ic_Sincronizado =@Ic_Sincronizado")
    ' All three key parts are always present here. Unlike the select builders there is no
    ' skip-on-zero, so a key value of 0 is matched literally.
    strCmd.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strCmd.AppendLine("       And Id_AjusteEDI = @Id_AjusteEDI")
    strCmd.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")
    '
    Return strCmd.ToString
  End Function

  ''' <summary>
  ''' Uses the same full key as the UPDATE, so it removes only rows matching all three key values.
  ''' </summary>
  Friend Shared Function _consultarSQLDelete() As String
    Dim strCmd As New StringBuilder
    '
    strCmd.AppendLine("DELETE ")
    strCmd.AppendLine("FROM   AjusteEDI")
    strCmd.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
    strCmd.AppendLine("       And Id_AjusteEDI = @Id_AjusteEDI")
    strCmd.AppendLine("       And Id_ResumoEletronicoCartaoEDI = @Id_ResumoEletronicoCartaoEDI")
    '
    Return strCmd.ToString
  End Function

#End Region

#End Region

End Class
