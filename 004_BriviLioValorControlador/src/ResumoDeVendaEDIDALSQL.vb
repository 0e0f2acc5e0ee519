''' <summary>
''' ResumoDeVendaEDI
''' </summary>
Friend Class ResumoDeVendaEDIDALSQL

   ''' <remarks>Obter o próximo identificador</remarks>
   Friend Shared Function _consultarSQLSelectIdentificador() As String
      ' Builds a one-value query: the largest IdResumoDeVenda plus one. For stored keys 3, 7 and
      ' 12 it returns 13.
      Dim SQL As New System.Text.StringBuilder

      ' When the table is empty, Max gives NULL and IsNull turns it into 0, so the first value
      ' returned is 1 rather than NULL.
      SQL.AppendLine("Select IsNull(Max(IdResumoDeVenda),0) + 1 ")
      ' NoLock reads without taking shared locks, so rows written by transactions that have not
      ' yet committed are counted in the Max too.
      SQL.AppendLine("From   ResumoDeVendaEDI With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar registro</remarks>
   Friend Shared Function _consultarSQLSelect(Optional DtCredito As String = "",
                                     Optional IdAdministradoraCartao As Integer = 0,
                                     Optional IdArquivoEDI As Integer = 0,
                                     Optional IdResumoDeVenda As Integer = 0,
                                     Optional NoAgencia As Integer = 0,
                                     Optional NoBanco As Integer = 0,
                                     Optional NoConta As Integer = 0,
                                     Optional NoEstabelecimento As Integer = 0,
                                     Optional NoResumoDeVenda As Integer = 0,
                                     Optional NoTipoResumoVenda As Integer = 0) As String
      ' Any argument left at its default (an empty string or 0) adds no condition. A call with no
      ' arguments therefore returns every row, and a stored value of 0 can never be used as a
      ' filter.
      Dim SQL As New System.Text.StringBuilder
      ' Starts False and becomes True at the first active filter. That filter is preceded by the
      ' single WHERE, and every later active filter is joined to it with And.
      Dim swPrimeiroParametro As Boolean

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ResumoDeVendaEDI.DtCredito,")
      SQL.AppendLine("       ResumoDeVendaEDI.DtResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdAdministradoraCartao,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdArquivoEDI,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdBandeira,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoAgencia,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoBanco,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoConta,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoEstabelecimento,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoTipoResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaAceito,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlBruto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlDesconto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlGorjeta,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlLiquido,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlTaxaServico,")
      ' BINARY_CHECKSUM(*) reduces every column of the table row to one integer. Two reads of an
      ' unchanged row give the same value, while most edits change it. Different rows can still
      ' produce equal values.
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ResumoDeVendaEDI With (NoLock)")

      ' DtCredito must not be Nothing, because Trim on Nothing throws a NullReferenceException
      ' before any SQL is built. A string made only of spaces counts as unset.
      If DtCredito.Trim <> "" Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         ' Upper is applied to the column only, and Like compares against @DtCredito exactly as
         ' bound. Any wildcard such as % must therefore already be in the value the caller
         ' supplies.
         SQL.AppendLine("Upper(ResumoDeVendaEDI.DtCredito) Like @DtCredito")
      End If
      ' Every block below repeats the same pattern. The caller must bind exactly the placeholders
      ' whose argument was non-default; binding is not done here.
      If IdAdministradoraCartao <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
      End If
      ' Worked case: IdArquivoEDI = 5, NoBanco = 0, NoConta = 7 and everything else default. This
      ' yields "WHERE", then the IdArquivoEDI test, then "And" and the NoConta test; NoBanco
      ' contributes nothing.
      If IdArquivoEDI <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.IdArquivoEDI=@IdArquivoEDI")
      End If
      If IdResumoDeVenda <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.IdResumoDeVenda=@IdResumoDeVenda")
      End If
      If NoAgencia <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoAgencia=@NoAgencia")
      End If
      If NoBanco <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoBanco=@NoBanco")
      End If
      If NoConta <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoConta=@NoConta")
      End If
      If NoEstabelecimento <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoEstabelecimento=@NoEstabelecimento")
      End If
      If NoResumoDeVenda <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoResumoDeVenda=@NoResumoDeVenda")
      End If
      If NoTipoResumoVenda <> 0 Then
         If Not swPrimeiroParametro Then
            SQL.AppendLine("WHERE    ")
            swPrimeiroParametro = True
         Else
            SQL.AppendLine("         And ")
         End If
         SQL.AppendLine("ResumoDeVendaEDI.NoTipoResumoVenda=@NoTipoResumoVenda")
      End If

      ' AppendLine puts each keyword and condition on its own line. The line breaks act as
      ' whitespace between them, so the pieces still read as one statement.
      Return SQL.ToString
   End Function

   ''' <remarks>Obter registro</remarks>
   Friend Shared Function _obterSQLSelect() As String
      ' Returns the same column list and checksum as _consultarSQLSelect, but the text ends at
      ' FROM. Run unchanged, it returns every row; any restriction has to be appended by the
      ' caller.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ResumoDeVendaEDI.DtCredito,")
      SQL.AppendLine("       ResumoDeVendaEDI.DtResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdAdministradoraCartao,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdArquivoEDI,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdBandeira,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoAgencia,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoBanco,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoConta,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoEstabelecimento,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoTipoResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaAceito,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlBruto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlDesconto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlGorjeta,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlLiquido,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlTaxaServico,")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ResumoDeVendaEDI With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Verificar se registro existe</remarks>
   Friend Shared Function _existeSQLSelect() As String
      ' Returns the same columns as _obterSQLSelect without No_CheckSum, and likewise ends at
      ' FROM. Whatever narrows the result comes from text appended afterwards.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       ResumoDeVendaEDI.DtCredito,")
      SQL.AppendLine("       ResumoDeVendaEDI.DtResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdAdministradoraCartao,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdArquivoEDI,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdBandeira,")
      SQL.AppendLine("       ResumoDeVendaEDI.IdResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoAgencia,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoBanco,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoConta,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoEstabelecimento,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoResumoDeVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.NoTipoResumoVenda,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaAceito,")
      SQL.AppendLine("       ResumoDeVendaEDI.QtComprovanteVendaRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlBruto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlDesconto,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlGorjeta,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlLiquido,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlRejeitado,")
      SQL.AppendLine("       ResumoDeVendaEDI.VlTaxaServico")
      SQL.AppendLine("FROM   ResumoDeVendaEDI With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Obter No_CheckSum SQL</remarks>
   Friend Shared Function _obterNoCheckSumSQLSelect() As String
      ' Because BINARY_CHECKSUM(*) covers all columns of the same single table, the value here
      ' lines up row for row with No_CheckSum from _consultarSQLSelect and _obterSQLSelect.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("SELECT ")
      SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
      SQL.AppendLine("FROM   ResumoDeVendaEDI With (NoLock)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para inclusão</remarks>
   Friend Shared Function _consultarSQLInsert() As String
      ' Every column, IdResumoDeVenda included, comes from a parameter, so the statement generates
      ' no key and all twenty-three parameters must be bound.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("INSERT INTO ResumoDeVendaEDI")
      SQL.AppendLine("           (DtCredito")
      SQL.AppendLine("           ,DtResumoVenda")
      SQL.AppendLine("           ,IdAdministradoraCartao")
      SQL.AppendLine("           ,IdArquivoEDI")
      SQL.AppendLine("           ,IdBandeira")
      SQL.AppendLine("           ,IdResumoDeVenda")
      SQL.AppendLine("           ,NoAgencia")
      SQL.AppendLine("           ,NoBanco")
      SQL.AppendLine("           ,NoConta")
      SQL.AppendLine("           ,NoEstabelecimento")
      SQL.AppendLine("           ,NoResumoDeVenda")
      SQL.AppendLine("           ,NoTipoResumoVenda")
      SQL.AppendLine("           ,QtComprovanteVendaAceito")
      SQL.AppendLine("           ,QtComprovanteVendaRejeitado")
      SQL.AppendLine("           ,VlBruto")
      SQL.AppendLine("           ,VlDesconto")
      SQL.AppendLine("           ,VlGorjeta")
      SQL.AppendLine("           ,VlLiquido")
      SQL.AppendLine("           ,VlRejeitado")
      SQL.AppendLine("           ,VlTaxaServico")
      ' NoParcela, QtParcela and DsIdentificadorUnico are written here but do not appear in the
      ' select column lists above. After insert they show up only through the checksum.
      SQL.AppendLine("           ,NoParcela")
      SQL.AppendLine("           ,QtParcela")
      SQL.AppendLine("           ,DsIdentificadorUnico)")
      SQL.AppendLine("VALUES")
      SQL.AppendLine("           (@DtCredito")
      SQL.AppendLine("           ,@DtResumoVenda")
      SQL.AppendLine("           ,@IdAdministradoraCartao")
      SQL.AppendLine("           ,@IdArquivoEDI")
      SQL.AppendLine("           ,@IdBandeira")
      SQL.AppendLine("           ,@IdResumoDeVenda")
      SQL.AppendLine("           ,@NoAgencia")
      SQL.AppendLine("           ,@NoBanco")
      SQL.AppendLine("           ,@NoConta")
      SQL.AppendLine("           ,@NoEstabelecimento")
      SQL.AppendLine("           ,@NoResumoDeVenda")
      SQL.AppendLine("           ,@NoTipoResumoVenda")
      SQL.AppendLine("           ,@QtComprovanteVendaAceito")
      SQL.AppendLine("           ,@QtComprovanteVendaRejeitado")
      SQL.AppendLine("           ,@VlBruto")
      SQL.AppendLine("           ,@VlDesconto")
      SQL.AppendLine("           ,@VlGorjeta")
      SQL.AppendLine("           ,@VlLiquido")
      SQL.AppendLine("           ,@VlRejeitado")
      SQL.AppendLine("           ,@VlTaxaServico")
      SQL.AppendLine("           ,@NoParcela")
      SQL.AppendLine("           ,@QtParcela")
      SQL.AppendLine("           ,@DsIdentificadorUnico)")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para alteração</remarks>
   Friend Shared Function _consultarSQLUpdate() As String
      ' The SET list covers the twenty columns the selects return. It leaves NoParcela, QtParcela
      ' and DsIdentificadorUnico untouched, so those keep whatever was written at insert.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("Update ResumoDeVendaEDI")
      SQL.AppendLine("SET    DtCredito = @DtCredito")
      SQL.AppendLine("      ,DtResumoVenda = @DtResumoVenda")
      SQL.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
      SQL.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
      SQL.AppendLine("      ,IdBandeira = @IdBandeira")
      ' IdResumoDeVenda is assigned like any other column, so this statement can change a row's
      ' key as well as its data.
      SQL.AppendLine("      ,IdResumoDeVenda = @IdResumoDeVenda")
      SQL.AppendLine("      ,NoAgencia = @NoAgencia")
      SQL.AppendLine("      ,NoBanco = @NoBanco")
      SQL.AppendLine("      ,NoConta = @NoConta")
      SQL.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
      SQL.AppendLine("      ,NoResumoDeVenda = @NoResumoDeVenda")
      SQL.AppendLine("      ,NoTipoResumoVenda = @NoTipoResumoVenda")
      SQL.AppendLine("      ,QtComprovanteVendaAceito = @QtComprovanteVendaAceito")
      SQL.AppendLine("      ,QtComprovanteVendaRejeitado = @QtComprovanteVendaRejeitado")
      SQL.AppendLine("      ,VlBruto = @VlBruto")
      SQL.AppendLine("      ,VlDesconto = @VlDesconto")
      SQL.AppendLine("      ,VlGorjeta = @VlGorjeta")
      SQL.AppendLine("      ,VlLiquido = @VlLiquido")
      SQL.AppendLine("      ,VlRejeitado = @VlRejeitado")
      ' The text ends after the last SET item. Which rows change depends entirely on the WHERE
      ' clause the caller appends; run as is, every row in the table receives the same values.
      SQL.AppendLine("      ,VlTaxaServico = @VlTaxaServico")

      Return SQL.ToString
   End Function

   ''' <remarks>Consultar para exclusão</remarks>
   Friend Shared Function _consultarSQLDelete() As String
      ' Like the update, this text stops at FROM. The set of removed rows is decided by a
      ' condition appended afterwards; executed as is, it removes every row.
      Dim SQL As New System.Text.StringBuilder

      SQL.AppendLine("DELETE ")
      SQL.AppendLine("FROM   ResumoDeVendaEDI")

      Return SQL.ToString
   End Function

End Class
