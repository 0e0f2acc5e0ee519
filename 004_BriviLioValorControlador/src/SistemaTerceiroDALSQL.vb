''' <summary>
''' SistemaTerceiro
''' </summary>
Friend Class SistemaTerceiroDALSQL

   ''' <remarks>Obter o próximo identificador</remarks>
   Friend Shared Function _consultarSQLSelectIdentificador() As String
      ' Returns the next candidate IdSistemaTerceiro as Max plus one. An empty table yields 1
      ' through IsNull, and NoLock counts uncommitted rows too.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("Select  IsNull(Max(IdSistemaTerceiro),0) + 1")
      SQL.AppendLine("FROM    SistemaTerceiro With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar registro</remarks>
   Friend Shared Function _consultarSQLSelect(Optional DsChaveSistemaTerceiro As String = "",
                                     Optional IdSistemaTerceiro As Integer = -1,
                                     Optional NmSistemaTerceiro As String = "") As String
      ' Here the unset value for IdSistemaTerceiro is -1, not 0, so passing 0 filters on key 0.
      ' The two name arguments treat empty or blank strings as unset.
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       SistemaTerceiro.DsChaveSistemaTerceiro,")
      ' DsSenhaCripto is returned by this read and included in each BINARY_CHECKSUM(*) over this
      ' table. Changing only that column still changes No_CheckSum.
      SQL.AppendLine("       SistemaTerceiro.DsSenhaCripto,")
      SQL.AppendLine("       SistemaTerceiro.IdSistemaTerceiro,")
      SQL.AppendLine("       SistemaTerceiro.NmSistemaTerceiro,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   SistemaTerceiro With (NoLock)")

      ' Neither string argument may be Nothing, since Trim is called on both before any condition
      ' is added.
      If DsChaveSistemaTerceiro.Trim <> "" Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         ' Upper applies to the column only, and the bound value is compared as given, including
         ' any % or _ wildcards. Example: DsChaveSistemaTerceiro "AB%", NmSistemaTerceiro "" and
         ' IdSistemaTerceiro -1 yield only this condition after WHERE.
         SQL.AppendLine("Upper(SistemaTerceiro.DsChaveSistemaTerceiro) Like @DsChaveSistemaTerceiro")
      End If
      If IdSistemaTerceiro <> -1 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("SistemaTerceiro.IdSistemaTerceiro=@IdSistemaTerceiro")
      End If
      If NmSistemaTerceiro.Trim <> "" Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("Upper(SistemaTerceiro.NmSistemaTerceiro) Like @NmSistemaTerceiro")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Obter registro</remarks>
   Friend Shared Function _obterSQLSelect(ByRef IdSistemaTerceiro As Integer) As String
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       SistemaTerceiro.DsChaveSistemaTerceiro,")
      SQL.AppendLine("       SistemaTerceiro.DsSenhaCripto,")
      SQL.AppendLine("       SistemaTerceiro.IdSistemaTerceiro,")
      SQL.AppendLine("       SistemaTerceiro.NmSistemaTerceiro,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   SistemaTerceiro With (NoLock)")


      ' Follows the same -1 convention as _consultarSQLSelect. -1 returns every row; any other
      ' value, 0 included, becomes a key lookup.
      If IdSistemaTerceiro <> -1 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("SistemaTerceiro.IdSistemaTerceiro=@IdSistemaTerceiro")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Verificar se registro existe</remarks>
   Friend Shared Function _existeSQLSelect(ByRef IdSistemaTerceiro As Integer) As String
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       SistemaTerceiro.DsChaveSistemaTerceiro,")
      SQL.AppendLine("       SistemaTerceiro.DsSenhaCripto,")
      SQL.AppendLine("       SistemaTerceiro.IdSistemaTerceiro,")
      SQL.AppendLine("       SistemaTerceiro.NmSistemaTerceiro")
      SQL.AppendLine("FROM   SistemaTerceiro With (NoLock)")


      ' This method and _obterNoCheckSumSQLSelect treat 0 as unset instead of -1. Passing 0 here
      ' returns every row, while -1 produces a lookup for key -1.
      If IdSistemaTerceiro <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("SistemaTerceiro.IdSistemaTerceiro=@IdSistemaTerceiro")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Obter No_CheckSum SQL</remarks>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdSistemaTerceiro As Integer) As String
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   SistemaTerceiro With (NoLock)")


      ' With a nonzero key, the single value returned is computed over the same table columns as
      ' No_CheckSum from the two selects above.
      If IdSistemaTerceiro <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("SistemaTerceiro.IdSistemaTerceiro=@IdSistemaTerceiro")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para inclusão</remarks>
   Friend Shared Function _consultarSQLInsert() As String
      Dim SQL As New System.Text.StringBuilder

      ' IdSistemaTerceiro is a bound parameter, so the caller supplies the key; the statement does
      ' not generate it.
      SQL.AppendLine("INSERT INTO SistemaTerceiro")
      SQL.AppendLine("           (DsChaveSistemaTerceiro")
      SQL.AppendLine("           ,DsSenhaCripto")
      SQL.AppendLine("           ,IdSistemaTerceiro")
      SQL.AppendLine("           ,NmSistemaTerceiro)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@DsChaveSistemaTerceiro")
      SQL.AppendLine("           ,@DsSenhaCripto")
      SQL.AppendLine("           ,@IdSistemaTerceiro")
      SQL.AppendLine("           ,@NmSistemaTerceiro)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para alteração</remarks>
   Friend Shared Function _consultarSQLUpdate() As String
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("Update SistemaTerceiro")
      SQL.AppendLine("SET    DsChaveSistemaTerceiro = @DsChaveSistemaTerceiro")
      SQL.AppendLine("      ,DsSenhaCripto = @DsSenhaCripto")
      SQL.AppendLine("      ,NmSistemaTerceiro = @NmSistemaTerceiro")
      ' The key is used only to pick rows and is never in SET, so an update cannot change
      ' IdSistemaTerceiro.
      SQL.AppendLine("WHERE  IdSistemaTerceiro = @IdSistemaTerceiro")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para exclusão</remarks>
   Friend Shared Function _consultarSQLDelete() As String
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   SistemaTerceiro")
      ' Removes by key alone; a key with no matching row removes nothing.
      SQL.AppendLine("WHERE  IdSistemaTerceiro = @IdSistemaTerceiro")

      Return SQL.ToString
   End Function

End Class
