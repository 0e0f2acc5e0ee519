Friend Class TipoImpostoDALSQL
   Friend Shared Function _consultarSQLSelectIdentificador() As String

      Dim query As New System.Text.StringBuilder

      Return query.ToString()
   End Function
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoImposto As Integer = 0) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoImposto.Cd_TipoImposto,")
      query.AppendLine("       TipoImposto.Ds_TipoImposto,")
      query.AppendLine("       TipoImposto.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoImposto")

      If CdTipoImposto <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoImposto.Cd_TipoImposto=@CdTipoImposto")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Gives the same text as _consultarSQLSelect. The ByRef code is only read, and 0 still means no
   ''' filter.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdTipoImposto As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoImposto.Cd_TipoImposto,")
      query.AppendLine("       TipoImposto.Ds_TipoImposto,")
      query.AppendLine("       TipoImposto.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoImposto")
      If CdTipoImposto <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoImposto.Cd_TipoImposto=@CdTipoImposto")
      End If

      Return query.ToString()
   End Function
   ''' <summary>
   ''' Leaves out No_CheckSum, so an existence check gets only the three table columns.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdTipoImposto As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoImposto.Cd_TipoImposto,")
      query.AppendLine("       TipoImposto.Ds_TipoImposto,")
      query.AppendLine("       TipoImposto.Ic_Sincronizado")
      query.AppendLine("FROM   TipoImposto")
      If CdTipoImposto <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoImposto.Cd_TipoImposto=@CdTipoImposto")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' BINARY_CHECKSUM(*) is computed over the row's columns, so comparing this value with one read
   ''' earlier shows whether the row changed. With 0 it returns one value per row.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoImposto As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoImposto")
      If CdTipoImposto <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoImposto.Cd_TipoImposto=@CdTipoImposto")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' The caller supplies the code, because the statement does not generate one.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("INSERT INTO TipoImposto")
      query.AppendLine("           (Cd_TipoImposto")
      query.AppendLine("           ,Ds_TipoImposto")
      query.AppendLine("           ,Ic_Sincronizado)")
      query.AppendLine("VALUES")
      query.AppendLine("           (@Cd_TipoImposto")
      query.AppendLine("           ,@Ds_TipoImposto")
      query.AppendLine("           ,@Ic_Sincronizado)")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Only the description and flag change, and the code stays the key. An unknown code affects
   ''' zero rows.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("Update TipoImposto")
      query.AppendLine("SET    Ds_TipoImposto = @Ds_TipoImposto")
      query.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_TipoImposto = @Cd_TipoImposto")
      Return query.ToString()
   End Function
   Friend Shared Function _consultarSQLDelete() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("DELETE ")
      query.AppendLine("FROM   TipoImposto")
      query.AppendLine("WHERE  Cd_TipoImposto = @Cd_TipoImposto")

      Return query.ToString()
   End Function

#Region "PAF"
   Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("Update TipoImposto")
      query.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_TipoImposto")
      query.AppendLine("      ,Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_TipoImposto = @Cd_TipoImposto")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Saves the current TipoImposto row count as No_CheckSum on the CheckSumTabela row named
   ''' 'TipoImposto'. IsNull keeps an empty table at 0.
   ''' </summary>
   Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

      Dim query As New System.Text.StringBuilder

      query.AppendLine("UPDATE CheckSumTabela")
      query.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM TipoImposto)")
      query.AppendLine("WHERE  Nm_Tabela = 'TipoImposto'")

      Return query.ToString()
   End Function
   ''' <summary>
   ''' Returns Qt_DiferencaCheckSum, the live count minus the saved one. Example: 10 saved and 12
   ''' now gives 2, and 0 means no change since the last save. If no 'TipoImposto' row exists, the
   ''' subquery is NULL and so is the result.
   ''' </summary>
   Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

      Dim query As New System.Text.StringBuilder

      query.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
      query.AppendLine("                             FROM   CheckSumTabela")
      query.AppendLine("                            WHERE  Nm_Tabela = 'TipoImposto') As Qt_DiferencaCheckSum")
      query.AppendLine("FROM   TipoImposto")

      Return query.ToString()
   End Function
   Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

      Dim query As New System.Text.StringBuilder

      query.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_TipoImposto")
      query.AppendLine("      ,Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_TipoImposto = @Cd_TipoImposto")

      Return query.ToString()
   End Function
#End Region

End Class
