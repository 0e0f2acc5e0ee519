''' <summary>
''' Builds SQL text for the TipoKardex table, including a batch that issues the next code from the
''' shared SequenciadorGeral counter. Select builders add filters only for a nonzero code or a
''' non-blank description, chaining them with And behind one WHERE. Insert, update and delete bind
''' underscore-named parameters. No state is kept between calls.
''' </summary>
Friend Class TipoKardexDALSQL
   ''' <summary>
   ''' The SELECT runs before the UPDATE in the same batch, so it returns the counter's value before
   ''' the increment, and the next call gets the following number. The value is the counter followed
   ''' by Parametro.No_BD left-padded with zeros to two characters, converted to integer. Example:
   ''' No_Sequencial 15 and No_BD 3 give '15'+'0'+'3' = 1503, and No_BD 12 needs no padding and
   ''' gives 1512.
   ''' </summary>
   Friend Shared Function _consultarSQLSelectIdentificador() As String

      Dim query As New System.Text.StringBuilder

      query.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
      query.AppendLine("FROM    SequenciadorGeral, Parametro  ")
      query.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoKardex'")
      query.AppendLine("UPDATE SequenciadorGeral ")
      query.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
      query.AppendLine("WHERE  Nm_Atributo = 'Cd_TipoKardex'")


      Return query.ToString()
   End Function
   ''' <summary>
   ''' The filters are applied in order: a nonzero code, then a description whose trimmed text is
   ''' not blank. Example: 5 and 'CAIXA%' give WHERE, the code test, And, then the LIKE test.
   ''' DsTipoKardex must not be Nothing, because .Trim is called on it.
   ''' </summary>
   Friend Shared Function _consultarSQLSelect(Optional ByVal CdTipoKardex As Integer = 0, Optional ByVal DsTipoKardex As String = "") As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoKardex.Cd_TipoKardex,")
      query.AppendLine("       TipoKardex.Ds_TipoKardex,")
      query.AppendLine("       TipoKardex.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoKardex")

      If CdTipoKardex <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoKardex.Cd_TipoKardex=@CdTipoKardex")
      End If
      ' The column is upper-cased before LIKE, and the pattern comes wholly from @DsTipoKardex, so
      ' wildcards and letter case belong in the bound value.
      If DsTipoKardex.Trim <> "" Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("Upper(TipoKardex.Ds_TipoKardex) Like @DsTipoKardex")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Uses only the code filter. The ByRef argument is read and left unchanged, and 0 selects every
   ''' row.
   ''' </summary>
   Friend Shared Function _obterSQLSelect(ByRef CdTipoKardex As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoKardex.Cd_TipoKardex,")
      query.AppendLine("       TipoKardex.Ds_TipoKardex,")
      query.AppendLine("       TipoKardex.Ic_Sincronizado,")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoKardex")
      If CdTipoKardex <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoKardex.Cd_TipoKardex=@CdTipoKardex")
      End If

      Return query.ToString()
   End Function
   ''' <summary>
   ''' Omits No_CheckSum, so a returned row just shows the code exists.
   ''' </summary>
   Friend Shared Function _existeSQLSelect(ByRef CdTipoKardex As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       TipoKardex.Cd_TipoKardex,")
      query.AppendLine("       TipoKardex.Ds_TipoKardex,")
      query.AppendLine("       TipoKardex.Ic_Sincronizado")
      query.AppendLine("FROM   TipoKardex")
      If CdTipoKardex <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoKardex.Cd_TipoKardex=@CdTipoKardex")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' Returns only the checksum, for comparison with the value read earlier alongside the row.
   ''' </summary>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdTipoKardex As Integer) As String

      Dim query As New System.Text.StringBuilder, where As Boolean
      query.AppendLine("SELECT ")
      query.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      query.AppendLine("FROM   TipoKardex")
      If CdTipoKardex <> 0 Then
         If where = False Then
            query.AppendLine("WHERE    ")
            where = True
         Else
            query.AppendLine("         And ")
         End If
         query.AppendLine("TipoKardex.Cd_TipoKardex=@CdTipoKardex")
      End If


      Return query.ToString()
   End Function
   ''' <summary>
   ''' The code must be supplied, since the statement does not generate one.
   ''' _consultarSQLSelectIdentificador is the builder here that issues new codes.
   ''' </summary>
   Friend Shared Function _consultarSQLInsert() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("INSERT INTO TipoKardex")
      query.AppendLine("           (Cd_TipoKardex")
      query.AppendLine("           ,Ds_TipoKardex")
      query.AppendLine("           ,Ic_Sincronizado)")
      query.AppendLine("VALUES")
      query.AppendLine("           (@Cd_TipoKardex")
      query.AppendLine("           ,@Ds_TipoKardex")
      query.AppendLine("           ,@Ic_Sincronizado)")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Updates the description and flag by code, and the key is left unchanged.
   ''' </summary>
   Friend Shared Function _consultarSQLUpdate() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("Update TipoKardex")
      query.AppendLine("SET    Ds_TipoKardex = @Ds_TipoKardex")
      query.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
      query.AppendLine("WHERE  Cd_TipoKardex = @Cd_TipoKardex")
      Return query.ToString()
   End Function
   ''' <summary>
   ''' Deletes by code, and no match means zero rows are affected.
   ''' </summary>
   Friend Shared Function _consultarSQLDelete() As String

      Dim query As New System.Text.StringBuilder
      query.AppendLine("DELETE ")
      query.AppendLine("FROM   TipoKardex")
      query.AppendLine("WHERE  Cd_TipoKardex = @Cd_TipoKardex")

      Return query.ToString()
   End Function

End Class
