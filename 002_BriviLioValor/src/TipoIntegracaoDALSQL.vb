Friend Class TipoIntegracaoDALSQL
   Friend Shared Function _consultarSQLSelectIdentificador() As String

      Dim query As New System.Text.StringBuilder

      Return query.ToString()
   End Function
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoIntegracao As Integer = 0) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoIntegracao.Cd_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ds_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoIntegracao")

      If CdTipoIntegracao <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoIntegracao.Cd_TipoIntegracao=@CdTipoIntegracao")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Gives the same text as _consultarSQLSelect. The ByRef code is only read, and 0 means no
   ''' filter.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdTipoIntegracao As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoIntegracao.Cd_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ds_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoIntegracao")
      If CdTipoIntegracao <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoIntegracao.Cd_TipoIntegracao=@CdTipoIntegracao")
      End If

      Return query.ToString()
   End Function
   ''' <summary>
   ''' No_CheckSum is omitted, so existence is judged by whether any row comes back.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdTipoIntegracao As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoIntegracao.Cd_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ds_TipoIntegracao,")
      query.AppendLine("       TipoIntegracao.Ic_Sincronizado")
      query.AppendLine("FROM   TipoIntegracao")
      If CdTipoIntegracao <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoIntegracao.Cd_TipoIntegracao=@CdTipoIntegracao")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Only the checksum is selected. Because BINARY_CHECKSUM(*) covers the row's columns, a changed
   ''' description or flag normally changes it.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoIntegracao As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoIntegracao")
      If CdTipoIntegracao <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoIntegracao.Cd_TipoIntegracao=@CdTipoIntegracao")
      End If


      Return query.ToString()
   End Function
   Friend Shared Function _consultarSQLInsert() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("INSERT INTO TipoIntegracao")
      query.AppendLine("           (Cd_TipoIntegracao")
      query.AppendLine("           ,Ds_TipoIntegracao")
      query.AppendLine("           ,Ic_Sincronizado)")
      query.AppendLine("VALUES")
      query.AppendLine("           (@Cd_TipoIntegracao")
      query.AppendLine("           ,@Ds_TipoIntegracao")
      query.AppendLine("           ,@Ic_Sincronizado)")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Rewrites the description and Ic_Sincronizado for the matching code without touching the code
   ''' itself. An unknown code affects no rows.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("Update TipoIntegracao")
      query.AppendLine("SET    Ds_TipoIntegracao = @Ds_TipoIntegracao")
      query.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_TipoIntegracao = @Cd_TipoIntegracao")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Deletes by code alone, and a code with no match affects zero rows.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("DELETE ")
      query.AppendLine("FROM   TipoIntegracao")
      query.AppendLine("WHERE  Cd_TipoIntegracao = @Cd_TipoIntegracao")

      Return query.ToString()
   End Function

End Class
