' Builds the SQL command text for the BrindeFidelidade table and its SequenciadorGeral counter,
' and returns each command as a string without running it. The caller must bind the named
' parameters. The read queries use names such as @CdBrindeFidelidade, while insert, update and
' delete use underscored names such as @Cd_BrindeFidelidade. Filters in the read queries are added
' only for arguments that differ from their defaults, so the set of parameters to bind depends on
' what was passed. The selects expose a BINARY_CHECKSUM column, and a separate query returns that
' checksum alone.
Imports System.Text

Friend Class BrindeFidelidadeDALSQL

#Region "DAL"

   ''' <summary>
   ''' Returns a two-statement batch with no parameters: it reads the counter row for
   ''' Cd_BrindeFidelidade, then increments it. The result set holds the value from before the
   ''' increment, so a stored 41 is returned as 41 and left as 42.
   ''' </summary>
   Friend Shared Function _consultarSQLSelectIdentificador() As String
      Dim SQL As New StringBuilder()
      SQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
      SQL.AppendLine("FROM    SequenciadorGeral")
      SQL.AppendLine("WHERE   Nm_Atributo = 'Cd_BrindeFidelidade'")
      SQL.AppendLine("UPDATE SequenciadorGeral ")
      SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
      SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_BrindeFidelidade'")
      Return SQL.ToString()
   End Function

   Friend Shared Function _consultarSQLSelect(Optional ByVal CdBrindeFidelidade As Integer = 0,
                                         Optional ByVal NmBrinde As String = "",
                                         Optional ByVal NoTipoBrindeFidelidade As Integer = 0,
                                         Optional ByVal IcDisponivelParaResgate As Integer = -1) As String
      Dim SQL As New StringBuilder()
      Dim Where As Boolean
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BrindeFidelidade.Cd_BrindeFidelidade,")
      SQL.AppendLine("       BrindeFidelidade.Ic_DisponivelParaResgate,")
      SQL.AppendLine("       BrindeFidelidade.Ic_Sincronizado,")
      SQL.AppendLine("       BrindeFidelidade.Im_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.Nm_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.No_TipoBrindeFidelidade,")
      ' Type 1 maps to OBJETO and type 2 to DESCONTO; any other value gives NULL in
      ' DS_TIPOBRINDEFIDELIDADE.
      SQL.AppendLine("       CASE BrindeFidelidade.NO_TIPOBRINDEFIDELIDADE WHEN 1 THEN 'OBJETO' WHEN 2 THEN  'DESCONTO' END AS DS_TIPOBRINDEFIDELIDADE,")
      SQL.AppendLine("       BrindeFidelidade.Qt_Ponto,")
      SQL.AppendLine("       BrindeFidelidade.Vl_Desconto,")
      ' BINARY_CHECKSUM(*) is computed over every column of the BrindeFidelidade row, so a change
      ' to any stored value usually changes this number.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   BrindeFidelidade")
      If CdBrindeFidelidade <> 0 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.Cd_BrindeFidelidade=@CdBrindeFidelidade")
      End If
      If NmBrinde.Trim() <> "" Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         ' The SQL upper-cases only the column and adds no wildcards, so the bound value must
         ' already be upper case and carry its own % or _ to match partially.
         SQL.AppendLine("Upper(BrindeFidelidade.Nm_Brinde) Like @NmBrinde")
      End If
      If NoTipoBrindeFidelidade <> 0 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.No_TipoBrindeFidelidade=@NoTipoBrindeFidelidade")
      End If
      ' The default is -1 rather than 0, so that 0 can still be asked for as a real filter value.
      If IcDisponivelParaResgate <> -1 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.Ic_DisponivelParaResgate =@IcDisponivelParaResgate")
      End If
      Return SQL.ToString()
   End Function

   ''' <summary>
   ''' Returns the same columns as _consultarSQLSelect but filters only by code. A code of 0 adds no
   ''' WHERE, so the query returns every row. The ByRef argument is read but never assigned.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdBrindeFidelidade As Integer) As String
      Dim SQL As New StringBuilder()
      Dim Where As Boolean
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BrindeFidelidade.Cd_BrindeFidelidade,")
      SQL.AppendLine("       BrindeFidelidade.Ic_DisponivelParaResgate,")
      SQL.AppendLine("       BrindeFidelidade.Ic_Sincronizado,")
      SQL.AppendLine("       BrindeFidelidade.Im_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.Nm_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.No_TipoBrindeFidelidade,")
      SQL.AppendLine("       CASE BrindeFidelidade.NO_TIPOBRINDEFIDELIDADE WHEN 1 THEN 'OBJETO' WHEN 2 THEN  'DESCONTO' END AS DS_TIPOBRINDEFIDELIDADE,")
      SQL.AppendLine("       BrindeFidelidade.Qt_Ponto,")
      SQL.AppendLine("       BrindeFidelidade.Vl_Desconto,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   BrindeFidelidade")
      If CdBrindeFidelidade <> 0 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.Cd_BrindeFidelidade=@CdBrindeFidelidade")
      End If
      Return SQL.ToString()
   End Function

   ''' <summary>
   ''' Same filter rule as _obterSQLSelect, but it returns only the stored columns, without the type
   ''' label or the checksum.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdBrindeFidelidade As Integer) As String
      Dim SQL As New StringBuilder()
      Dim Where As Boolean
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BrindeFidelidade.Cd_BrindeFidelidade,")
      SQL.AppendLine("       BrindeFidelidade.Ic_DisponivelParaResgate,")
      SQL.AppendLine("       BrindeFidelidade.Ic_Sincronizado,")
      SQL.AppendLine("       BrindeFidelidade.Im_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.Nm_Brinde,")
      SQL.AppendLine("       BrindeFidelidade.No_TipoBrindeFidelidade,")
      SQL.AppendLine("       BrindeFidelidade.Qt_Ponto,")
      SQL.AppendLine("       BrindeFidelidade.Vl_Desconto")
      SQL.AppendLine("FROM   BrindeFidelidade")
      If CdBrindeFidelidade <> 0 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.Cd_BrindeFidelidade=@CdBrindeFidelidade")
      End If
      Return SQL.ToString()
   End Function

   ''' <summary>
   ''' Uses the same checksum expression as the No_CheckSum column of the selects above, so for an
   ''' unchanged row both give the same value. A code of 0 returns one checksum per row.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBrindeFidelidade As Integer) As String
      Dim SQL As New StringBuilder()
      Dim Where As Boolean
      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   BrindeFidelidade")
      If CdBrindeFidelidade <> 0 Then
         If Not Where Then
            SQL.AppendLine("WHERE    ")
            Where = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("BrindeFidelidade.Cd_BrindeFidelidade=@CdBrindeFidelidade")
      End If
      Return SQL.ToString()
   End Function

   Friend Shared Function _consultarSQLInsert() As String
      Dim SQL As New StringBuilder()
      SQL.AppendLine("INSERT INTO BrindeFidelidade")
      SQL.AppendLine("           (Cd_BrindeFidelidade")
      SQL.AppendLine("           ,Ic_DisponivelParaResgate")
      SQL.AppendLine("           ,Ic_Sincronizado")
      SQL.AppendLine("           ,Im_Brinde")
      SQL.AppendLine("           ,Nm_Brinde")
      SQL.AppendLine("           ,No_TipoBrindeFidelidade")
      SQL.AppendLine("           ,Qt_Ponto")
      SQL.AppendLine("           ,Vl_Desconto)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@Cd_BrindeFidelidade")
      SQL.AppendLine("           ,@Ic_DisponivelParaResgate")
      SQL.AppendLine("           ,@Ic_Sincronizado")
      SQL.AppendLine("           ,@Im_Brinde")
      SQL.AppendLine("           ,@Nm_Brinde")
      SQL.AppendLine("           ,@No_TipoBrindeFidelidade")
      SQL.AppendLine("           ,@Qt_Ponto")
      SQL.AppendLine("           ,@Vl_Desconto)")
      Return SQL.ToString()
   End Function

   Friend Shared Function _consultarSQLUpdate() As String
      Dim SQL As New StringBuilder()
      SQL.AppendLine("Update BrindeFidelidade")
      SQL.AppendLine("SET    Ic_DisponivelParaResgate = @Ic_DisponivelParaResgate")
      SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      SQL.AppendLine("      ,Im_Brinde = @Im_Brinde")
      SQL.AppendLine("      ,Nm_Brinde = @Nm_Brinde")
      SQL.AppendLine("      ,No_TipoBrindeFidelidade = @No_TipoBrindeFidelidade")
      SQL.AppendLine("      ,Qt_Ponto = @Qt_Ponto")
      SQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
      SQL.AppendLine("WHERE  Cd_BrindeFidelidade = @Cd_BrindeFidelidade")
      Return SQL.ToString()
   End Function


   Friend Shared Function _consultarSQLDelete() As String
      Dim SQL As New StringBuilder()
      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   BrindeFidelidade")
      SQL.AppendLine("WHERE  Cd_BrindeFidelidade = @Cd_BrindeFidelidade")
      Return SQL.ToString()
   End Function

#End Region

End Class
