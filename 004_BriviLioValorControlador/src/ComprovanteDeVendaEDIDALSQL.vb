' Builds SQL Server command text for the ComprovanteDeVendaEDI table, leaving all values to named
' parameters. The next IdComprovanteVenda comes from Max plus one. The list query adds one
' equality condition for each filter that is given. The other select texts read the columns, the
' checksum or both, with no condition. The insert and update texts list all sixteen columns, so
' the caller binds every one of them, the key included. No state is kept, so the builders can be
' called in any order.
Imports System.Text

Friend Class ComprovanteDeVendaEDIDALSQL

#Region " Métodos Internos "

    ''' <summary>
    ''' Returns the largest IdComprovanteVenda plus one. On an empty table Max gives NULL, IsNull
    ''' makes it 0, and the result is 1.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select IsNull(Max(IdComprovanteVenda),0) + 1 ")
        sSQL.AppendLine("From   ComprovanteDeVendaEDI")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' DtComprovanteVenda defaults to midnight of the default Date, which equals Nothing, and each
    ''' Int32 filter defaults to 0, which also equals Nothing. A parameter left at its default adds
    ''' no condition, so calling with no arguments returns every row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal DtComprovanteVenda As Date = #12:00:00 AM#,
                                               Optional ByVal IdAdministradoraCartao As Int32 = 0,
                                               Optional ByVal IdArquivoEDI As Int32 = 0,
                                               Optional ByVal IdComprovanteVenda As Int32 = 0,
                                               Optional ByVal IdMotivoRejeicao As Int32 = 0,
                                               Optional ByVal IdResumoDeVenda As Int32 = 0,
                                               Optional ByVal IdTipoCaptura As Int32 = 0,
                                               Optional ByVal NoEstabelecimento As Int32 = 0) As String
        Dim sSQL As New StringBuilder
        ' Set once the first condition writes WHERE, so each later condition starts with And. With
        ' IdArquivoEDI 3 and IdTipoCaptura 2, the text ends WHERE ...IdArquivoEDI=@IdArquivoEDI
        ' And ...IdTipoCaptura=@IdTipoCaptura.
        Dim bPossuiParam As Boolean

        ' Every column carries its table prefix. The four Vl value columns and the Ds text columns
        ' are returned but cannot be filtered on here.
        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsAutorizacao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsNumeroCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsTerminal,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DtComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdAdministradoraCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdArquivoEDI,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdMotivoRejeicao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdResumoDeVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdTipoCaptura,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.NoEstabelecimento,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlDesconto,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlGorjeta,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlLiquido,")
        ' BINARY_CHECKSUM(*) folds every column of the row into one integer, which changes for
        ' most edits, although two different rows can share a value.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock takes no shared locks, so rows written by transactions that are not yet committed
        ' can appear in the result.
        sSQL.AppendLine("FROM   ComprovanteDeVendaEDI With (NoLock)")

        ' Dates compare with Nothing by value, so only the default Date skips this filter. Any
        ' other date is matched by exact equality, time of day included, against the stored
        ' column.
        If DtComprovanteVenda <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.DtComprovanteVenda=@DtComprovanteVenda")
        End If

        ' This and each later Int32 filter follow the same rule: 0 equals Nothing and adds no
        ' condition, so a stored value of 0 cannot be filtered for.
        If IdAdministradoraCartao <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdAdministradoraCartao=@IdAdministradoraCartao")
        End If

        If IdArquivoEDI <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdArquivoEDI=@IdArquivoEDI")
        End If

        ' The key is one of eight filters, and combining it with others narrows the result
        ' further. For example, IdComprovanteVenda 10 with NoEstabelecimento 55 returns a row only
        ' if both match.
        If IdComprovanteVenda <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdComprovanteVenda=@IdComprovanteVenda")
        End If

        If IdMotivoRejeicao <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdMotivoRejeicao=@IdMotivoRejeicao")
        End If

        If IdResumoDeVenda <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdResumoDeVenda=@IdResumoDeVenda")
        End If

        If IdTipoCaptura <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.IdTipoCaptura=@IdTipoCaptura")
        End If

        If NoEstabelecimento <> Nothing Then
            If Not bPossuiParam Then
                sSQL.AppendLine("WHERE    ")
                bPossuiParam = True
            Else
                sSQL.AppendLine("         And ")
            End If
            sSQL.AppendLine("ComprovanteDeVendaEDI.NoEstabelecimento=@NoEstabelecimento")
        End If

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Returns the full column list plus the checksum, and builds no WHERE clause, so the text as
    ''' built reads every row of the table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsAutorizacao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsNumeroCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsTerminal,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DtComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdAdministradoraCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdArquivoEDI,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdMotivoRejeicao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdResumoDeVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdTipoCaptura,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.NoEstabelecimento,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlDesconto,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlGorjeta,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlLiquido,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   ComprovanteDeVendaEDI With (NoLock)")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Uses the same columns as the read above but without the checksum, and likewise adds no
    ''' condition.
    ''' </summary>
    Friend Shared Function _existeSQLSelect() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsAutorizacao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsNumeroCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DsTerminal,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.DtComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdAdministradoraCartao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdArquivoEDI,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdMotivoRejeicao,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdResumoDeVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.IdTipoCaptura,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.NoEstabelecimento,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlComprovanteVenda,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlDesconto,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlGorjeta,")
        sSQL.AppendLine("       ComprovanteDeVendaEDI.VlLiquido")
        sSQL.AppendLine("FROM   ComprovanteDeVendaEDI With (NoLock)")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Produces one No_CheckSum per row of the table, with no condition in the text.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   ComprovanteDeVendaEDI With (NoLock)")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Inserts one row with all sixteen columns, the key included, so the caller supplies
    ''' IdComprovanteVenda; _consultarSQLSelectIdentificador yields one candidate value as Max plus
    ''' one.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("INSERT INTO ComprovanteDeVendaEDI")
        sSQL.AppendLine("           (DsAutorizacao")
        sSQL.AppendLine("           ,DsComprovanteVenda")
        sSQL.AppendLine("           ,DsNumeroCartao")
        sSQL.AppendLine("           ,DsTerminal")
        sSQL.AppendLine("           ,DtComprovanteVenda")
        sSQL.AppendLine("           ,IdAdministradoraCartao")
        sSQL.AppendLine("           ,IdArquivoEDI")
        sSQL.AppendLine("           ,IdComprovanteVenda")
        sSQL.AppendLine("           ,IdMotivoRejeicao")
        sSQL.AppendLine("           ,IdResumoDeVenda")
        sSQL.AppendLine("           ,IdTipoCaptura")
        sSQL.AppendLine("           ,NoEstabelecimento")
        sSQL.AppendLine("           ,VlComprovanteVenda")
        sSQL.AppendLine("           ,VlDesconto")
        sSQL.AppendLine("           ,VlGorjeta")
        sSQL.AppendLine("           ,VlLiquido)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@DsAutorizacao")
        sSQL.AppendLine("           ,@DsComprovanteVenda")
        sSQL.AppendLine("           ,@DsNumeroCartao")
        sSQL.AppendLine("           ,@DsTerminal")
        sSQL.AppendLine("           ,@DtComprovanteVenda")
        sSQL.AppendLine("           ,@IdAdministradoraCartao")
        sSQL.AppendLine("           ,@IdArquivoEDI")
        sSQL.AppendLine("           ,@IdComprovanteVenda")
        sSQL.AppendLine("           ,@IdMotivoRejeicao")
        sSQL.AppendLine("           ,@IdResumoDeVenda")
        sSQL.AppendLine("           ,@IdTipoCaptura")
        sSQL.AppendLine("           ,@NoEstabelecimento")
        sSQL.AppendLine("           ,@VlComprovanteVenda")
        sSQL.AppendLine("           ,@VlDesconto")
        sSQL.AppendLine("           ,@VlGorjeta")
        sSQL.AppendLine("           ,@VlLiquido)")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Assigns all sixteen columns from parameters, IdComprovanteVenda included, so every one of
    ''' these parameters must be bound before the text runs.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update ComprovanteDeVendaEDI")
        sSQL.AppendLine("SET    DsAutorizacao = @DsAutorizacao")
        sSQL.AppendLine("      ,DsComprovanteVenda = @DsComprovanteVenda")
        sSQL.AppendLine("      ,DsNumeroCartao = @DsNumeroCartao")
        sSQL.AppendLine("      ,DsTerminal = @DsTerminal")
        sSQL.AppendLine("      ,DtComprovanteVenda = @DtComprovanteVenda")
        sSQL.AppendLine("      ,IdAdministradoraCartao = @IdAdministradoraCartao")
        sSQL.AppendLine("      ,IdArquivoEDI = @IdArquivoEDI")
        sSQL.AppendLine("      ,IdComprovanteVenda = @IdComprovanteVenda")
        sSQL.AppendLine("      ,IdMotivoRejeicao = @IdMotivoRejeicao")
        sSQL.AppendLine("      ,IdResumoDeVenda = @IdResumoDeVenda")
        sSQL.AppendLine("      ,IdTipoCaptura = @IdTipoCaptura")
        sSQL.AppendLine("      ,NoEstabelecimento = @NoEstabelecimento")
        sSQL.AppendLine("      ,VlComprovanteVenda = @VlComprovanteVenda")
        sSQL.AppendLine("      ,VlDesconto = @VlDesconto")
        sSQL.AppendLine("      ,VlGorjeta = @VlGorjeta")
        sSQL.AppendLine("      ,VlLiquido = @VlLiquido")

        Return sSQL.ToString

    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   ComprovanteDeVendaEDI")

        Return sSQL.ToString

    End Function

#End Region

End Class
