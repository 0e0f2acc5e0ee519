' Builds SQL Server command texts for the ten columns of ParcelaComprovanteDeVendaEDI. Only
' _consultarSQLSelect takes arguments: it appends an equality filter for each of six columns whose
' argument is set. A boWhere flag makes the first of those filters read WHERE and the rest And.
' The other selects, the update and the delete return fixed text with no WHERE clause. The insert
' and update list the same ten columns in the same order, and each text needs a parameter for
' every placeholder it names.
Imports System.Text

Friend Class ParcelaComprovanteDeVendaEDIDALSQL

#Region " Instrução SQL SELECT "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal DtCreditoParcela As DateTime = Nothing,
                                               Optional ByVal IdAdministradoraCartao As Int32 = 0,
                                               Optional ByVal IdArquivoEDI As Int32 = 0,
                                               Optional ByVal IdComprovanteVenda As Int32 = 0,
                                               Optional ByVal IdResumoDeVenda As Int32 = 0,
                                               Optional ByVal NoEstabelecimento As Int32 = 0
                                               ) As String
        Dim SQL As New StringBuilder
        Dim boWhere As Boolean

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.DtCreditoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdArquivoEDI,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdComprovanteVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdResumoDeVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlDesconto,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlLiquido,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlParcela,")
        ' BINARY_CHECKSUM(*) is computed over the row's columns, so a change to one of them
        ' usually changes No_CheckSum, though different rows can still share a value.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParcelaComprovanteDeVendaEDI With (NoLock)")
        ' A DateTime cannot be Nothing, so the default is DateTime.MinValue, and the comparison
        ' tests for that value; passing MinValue explicitly therefore also means no date filter.
        ' The match is exact equality, so a stored value with a time of day only matches a
        ' parameter with the same time.
        If DtCreditoParcela <> Nothing Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.DtCreditoParcela=@DtCreditoParcela")
        End If
        If IdAdministradoraCartao <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If
        If IdArquivoEDI <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.IdArquivoEDI=@IdArquivoEDI")
        End If
        If IdComprovanteVenda <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.IdComprovanteVenda=@IdComprovanteVenda")
        End If
        If IdResumoDeVenda <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If
        If NoEstabelecimento <> 0 Then
            If Not boWhere Then
                SQL.AppendLine("WHERE    ")
                boWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ParcelaComprovanteDeVendaEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It has the same column list as _consultarSQLSelect but no filter, so it reads every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.DtCreditoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdArquivoEDI,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdComprovanteVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdResumoDeVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlDesconto,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlLiquido,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlParcela,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParcelaComprovanteDeVendaEDI With (NoLock)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' It returns all ten columns with no filter and no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.DtCreditoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdAdministradoraCartao,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdArquivoEDI,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdComprovanteVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.IdResumoDeVenda,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoEstabelecimento,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.NoParcela,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlDesconto,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlLiquido,")
        SQL.AppendLine("       ParcelaComprovanteDeVendaEDI.VlParcela")
        SQL.AppendLine("FROM   ParcelaComprovanteDeVendaEDI With (NoLock)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' With no WHERE clause it returns one checksum per row, and with no ORDER BY the rows come in
    ''' no guaranteed order.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ParcelaComprovanteDeVendaEDI With (NoLock)")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL INSERT "

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder

        ' The column list and the VALUES list must stay in the same order, since each value lands
        ' in the column at its position.
        SQL.AppendLine("INSERT INTO ParcelaComprovanteDeVendaEDI")
        SQL.AppendLine("           (DtCreditoParcela")
        SQL.AppendLine("           ,IdAdministradoraCartao")
        SQL.AppendLine("           ,IdArquivoEDI")
        SQL.AppendLine("           ,IdComprovanteVenda")
        SQL.AppendLine("           ,IdResumoDeVenda")
        SQL.AppendLine("           ,NoEstabelecimento")
        SQL.AppendLine("           ,NoParcela")
        SQL.AppendLine("           ,VlDesconto")
        SQL.AppendLine("           ,VlLiquido")
        SQL.AppendLine("           ,VlParcela)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@DtCreditoParcela")
        SQL.AppendLine("           ,@IdAdministradoraCartao")
        SQL.AppendLine("           ,@IdArquivoEDI")
        SQL.AppendLine("           ,@IdComprovanteVenda")
        SQL.AppendLine("           ,@IdResumoDeVenda")
        SQL.AppendLine("           ,@NoEstabelecimento")
        SQL.AppendLine("           ,@NoParcela")
        SQL.AppendLine("           ,@VlDesconto")
        SQL.AppendLine("           ,@VlLiquido")
        SQL.AppendLine("           ,@VlParcela)")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL UPDATE "

    ''' <summary>
    ''' Every column is assigned from its parameter, the identifying ones included, so all ten
    ''' parameters must be bound even when only one value changes.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update ParcelaComprovanteDeVendaEDI")
        SQL.AppendLine("SET    DtCreditoParcela = @DtCreditoParcela")
        SQL.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        SQL.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        SQL.AppendLine("      ,IdComprovanteVenda = @IdComprovanteVenda")
        SQL.AppendLine("      ,IdResumoDeVenda = @IdResumoDeVenda")
        SQL.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        SQL.AppendLine("      ,NoParcela = @NoParcela")
        SQL.AppendLine("      ,VlDesconto = @VlDesconto")
        SQL.AppendLine("      ,VlLiquido = @VlLiquido")
        SQL.AppendLine("      ,VlParcela = @VlParcela")

        Return SQL.ToString

    End Function

#End Region

#Region " Instrução SQL DELETE "

    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ParcelaComprovanteDeVendaEDI")

        Return SQL.ToString

    End Function

#End Region

End Class
