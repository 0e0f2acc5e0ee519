''' <summary>
''' ServicoWeb
''' </summary>
Friend Class ServicoWebDALSQL

   ''' <remarks>Obter o próximo identificador</remarks>
   Friend Shared Function _consultarSQLSelectIdentificador() As String
      ' Returns the next candidate IdServicoWeb as Max plus one. IsNull makes it 1 for an empty
      ' table, and NoLock lets uncommitted rows count toward the Max.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("Select IsNull(Max(IdServicoWeb),0) + 1 ")
      SQL.AppendLine("From   ServicoWeb With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar registro</remarks>
   Friend Shared Function _consultarSQLSelect(Optional IdServicoWeb As Integer = 0,
                                     Optional IdCliente As Integer = 0) As String
      ' The INNER JOIN drops any ServicoWeb row whose IdCliente has no matching Cliente row. Such
      ' rows never appear in this result, even with both filters unset.
      Dim SQL As New System.Text.StringBuilder
      ' Works as in the other builders: the first active filter writes WHERE and the second writes
      ' And. With both arguments at 0, every joined row is returned.
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ServicoWeb.IdServicoWeb,")
      SQL.AppendLine("       ServicoWeb.DsUrlServicoWeb,")
      SQL.AppendLine("       ServicoWeb.IdCliente,")
      SQL.AppendLine("       ServicoWeb.NmServicoWeb,")
      SQL.AppendLine("       Cliente.NmCliente,")
      ' Over the join, * spans the columns of both ServicoWeb and Cliente. An edit to the related
      ' Cliente row therefore also changes this No_CheckSum.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ServicoWeb With (NoLock)")
      SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ServicoWeb.IdCliente")

      If IdServicoWeb <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ServicoWeb.IdServicoWeb=@IdServicoWeb")
      End If
      If IdCliente <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         ' Filtering on Cliente.IdCliente gives the same rows as filtering on
         ' ServicoWeb.IdCliente, because the join requires them to be equal. IdServicoWeb = 0 with
         ' IdCliente = 4 yields "WHERE" followed by this test alone.
         SQL.AppendLine("Cliente.IdCliente=@IdCliente")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Obter registro</remarks>
   Friend Shared Function _obterSQLSelect(ByRef IdServicoWeb As Integer) As String
      ' IdServicoWeb is passed ByRef but only read. A value of 0 produces no WHERE, so every
      ' joined row is returned; any other value becomes a single-key lookup through @IdServicoWeb.
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ServicoWeb.IdServicoWeb,")
      SQL.AppendLine("       ServicoWeb.DsUrlServicoWeb,")
      SQL.AppendLine("       ServicoWeb.IdCliente,")
      SQL.AppendLine("       ServicoWeb.NmServicoWeb,")
      SQL.AppendLine("       Cliente.NmCliente,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ServicoWeb With (NoLock)")
      SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ServicoWeb.IdCliente")

      If IdServicoWeb <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ServicoWeb.IdServicoWeb=@IdServicoWeb")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Verificar se registro existe</remarks>
   Friend Shared Function _existeSQLSelect(ByRef IdServicoWeb As Integer) As String
      ' Unlike the reads above, this query has no join to Cliente and no checksum. A ServicoWeb
      ' row is found here even when its IdCliente has no Cliente row.
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ServicoWeb.IdServicoWeb,")
      SQL.AppendLine("       ServicoWeb.DsUrlServicoWeb,")
      SQL.AppendLine("       ServicoWeb.IdCliente,")
      SQL.AppendLine("       ServicoWeb.NmServicoWeb")
      SQL.AppendLine("FROM   ServicoWeb With (NoLock)")

      If IdServicoWeb <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ServicoWeb.IdServicoWeb=@IdServicoWeb")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Obter No_CheckSum SQL</remarks>
   Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdServicoWeb As Integer) As String
      ' Uses the same FROM and join as _consultarSQLSelect and _obterSQLSelect. The checksum here
      ' is therefore computed over the same columns as their No_CheckSum for the same row.
      Dim SQL As New System.Text.StringBuilder
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ServicoWeb With (NoLock)")
      SQL.AppendLine("       INNER JOIN Cliente With (NoLock) On Cliente.IdCliente = ServicoWeb.IdCliente")

      If IdServicoWeb <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ServicoWeb.IdServicoWeb=@IdServicoWeb")
      End If

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para inclusão</remarks>
   Friend Shared Function _consultarSQLInsert() As String
      ' The key is a bound parameter, not generated by the database. The caller supplies
      ' @IdServicoWeb together with the other three values.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("INSERT INTO ServicoWeb")
      SQL.AppendLine("           (IdServicoWeb")
      SQL.AppendLine("           ,DsUrlServicoWeb")
      SQL.AppendLine("           ,IdCliente")
      SQL.AppendLine("           ,NmServicoWeb)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@IdServicoWeb")
      SQL.AppendLine("           ,@DsUrlServicoWeb")
      SQL.AppendLine("           ,@IdCliente")
      SQL.AppendLine("           ,@NmServicoWeb)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para alteração</remarks>
   Friend Shared Function _consultarSQLUpdate() As String
      ' IdServicoWeb appears only in the WHERE clause, never in SET. An update changes only rows
      ' with that key and cannot alter the key itself.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("Update ServicoWeb")
      SQL.AppendLine("SET    DsUrlServicoWeb = @DsUrlServicoWeb")
      SQL.AppendLine("      ,IdCliente = @IdCliente")
      SQL.AppendLine("      ,NmServicoWeb = @NmServicoWeb")
      SQL.AppendLine("WHERE  IdServicoWeb = @IdServicoWeb")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para exclusão</remarks>
   Friend Shared Function _consultarSQLDelete() As String
      ' Deletion is by key alone; a key with no matching row deletes nothing.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   ServicoWeb")
      SQL.AppendLine("WHERE  IdServicoWeb = @IdServicoWeb")

      Return SQL.ToString
   End Function

End Class
