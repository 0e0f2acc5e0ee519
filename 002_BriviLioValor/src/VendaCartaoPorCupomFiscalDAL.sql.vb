' Builds the SQL text that the VendaCartaoPorCupomFiscal data layer sends to SQL Server. It covers
' filtered selects, an existence select, a checksum-only select, and insert, update and delete
' statements. Every select builder follows one pattern: each of six key values is checked against
' its unset value (zero, or the default Date), and only set values become equality tests, the
' first introduced by WHERE and the rest by And. The returned strings name parameters but carry no
' values, so the caller must bind every placeholder left in the text. Filter parameters have no
' underscore (@CdCartao), while insert, update and delete use underscored names (@Cd_Cartao).
Imports System.Data.SqlClient
Imports System.Text

Partial Class VendaCartaoPorCupomFiscalDALSQL

#Region "Private Methods"

    ''' <summary>
    ''' Gera o comando de SQL de seleção do identificador
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim wStr As New StringBuilder

        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de seleção
    ''' </summary>
    ''' <param name="CdCartao"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoCartao"></param>
    ''' <returns></returns>
    Friend Shared Function _consultarSQLSelect(Optional CdCartao As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0, Optional CdTipoCartao As Int32 = 0, Optional DtEmissao As Date = #12:00:00 AM#, Optional NoCupomFiscal As Int32 = 0, Optional NoImpressora As Byte = 0) As String
        ' Every argument is optional, and its default also means "no filter": zero for the numeric
        ' keys and the default Date for DtEmissao, so a row whose key really is 0 cannot be
        ' selected by that key. wClausula starts False and becomes True once WHERE is written, so
        ' later filters get And instead. Example: with CdCartao=5, NoImpressora=2 and the rest
        ' left at their defaults, the text gets WHERE, Cd_Cartao=@CdCartao, And,
        ' No_Impressora=@NoImpressora, each on its own line.
        Dim wClausula As Boolean
        Dim wStr As New StringBuilder

        wStr.AppendLine("SELECT ")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_Cartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_TipoCartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Aprovacao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Emissao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Aprovado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Sincronizado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_CupomFiscal,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_Impressora,")
        ' BINARY_CHECKSUM(*) is computed over every column of the row and returned as No_CheckSum,
        ' so a caller can compare it with a later read of the same row; different rows can still
        ' produce the same value.
        wStr.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        wStr.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        ' The six filter blocks are independent and always run in this order; the order only
        ' decides which set filter receives WHERE.
        If Not CdCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            ' The column is qualified with the table name, but the parameter name has no
            ' underscore; binding @Cd_Cartao instead would leave @CdCartao undeclared and the
            ' server would reject the query.
            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_Cartao=@CdCartao")
        End If

        ' The text only references the parameters of filters that passed their check, so the
        ' caller needs to bind just those.
        If Not CdPessoaUsuaria = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_TipoCartao=@CdTipoCartao")
        End If

        ' #12:00:00 AM# equals the default Date value in Visual Basic, so an unset DtEmissao adds
        ' no filter; any real date, even at midnight, differs from it and filters by exact
        ' equality on Dt_Emissao.
        If Not DtEmissao = #12:00:00 AM# Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If Not NoCupomFiscal = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        ' NoImpressora is a Byte, so only values 1 to 255 can filter, and 0 means unset.
        If Not NoImpressora = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_Impressora=@NoImpressora")
        End If

        ' With no filter set, the text ends at FROM and selects every row of the table.
        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de seleção
    ''' </summary>
    ''' <param name="CdCartao"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoCartao"></param>
    ''' <returns></returns>
    Friend Shared Function _obterSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte) As String
        ' Produces the same text as _consultarSQLSelect, but all six arguments are required; they
        ' are passed ByRef yet only read, never assigned here.
        Dim wClausula As Boolean
        Dim wStr As New StringBuilder

        wStr.AppendLine("SELECT ")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_Cartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_TipoCartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Aprovacao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Emissao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Aprovado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Sincronizado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_CupomFiscal,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_Impressora,")
        wStr.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        wStr.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        If Not CdCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_Cartao=@CdCartao")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_TipoCartao=@CdTipoCartao")
        End If

        If Not DtEmissao = #12:00:00 AM# Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If Not NoCupomFiscal = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If Not NoImpressora = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_Impressora=@NoImpressora")
        End If

        ' The returned text has no ORDER BY, so rows come back in whatever order the server
        ' chooses.
        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de existência
    ''' </summary>
    ''' <param name="CdCartao"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoCartao"></param>
    ''' <returns></returns>
    Friend Shared Function _existeSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte) As String
        ' Builds the same filtered select without the No_CheckSum column and lists
        ' Cd_PessoaUsuaria before Cd_Cartao, so a reader that uses column ordinals sees a
        ' different order than with the other selects.
        Dim wClausula As Boolean
        Dim wStr As New StringBuilder

        wStr.AppendLine("SELECT ")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_Cartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Cd_TipoCartao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Aprovacao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Dt_Emissao,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Aprovado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.Ic_Sincronizado,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_CupomFiscal,")
        wStr.AppendLine("       VendaCartaoPorCupomFiscal.No_Impressora")
        wStr.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        ' The filter logic mirrors _consultarSQLSelect block for block, so a change to one filter
        ' has to be repeated in each of the four select builders to keep their results in step.
        If Not CdCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_Cartao=@CdCartao")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_TipoCartao=@CdTipoCartao")
        End If

        If Not DtEmissao = #12:00:00 AM# Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If Not NoCupomFiscal = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If Not NoImpressora = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return wStr.ToString
    End Function

    ''' <summary>
    '''  Gera o comando de SQL para obter o checksum
    ''' </summary>
    ''' <param name="CdCartao"></param>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="CdTipoCartao"></param>
    ''' <returns></returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCartao As Int32, ByRef CdPessoaUsuaria As Int32, ByRef CdTipoCartao As Int32, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Int32, ByRef NoImpressora As Byte) As String
        ' Returns only BINARY_CHECKSUM(*), one value per matching row, under the same optional
        ' filters; a caller that expects a single checksum must set enough keys to match one row.
        Dim wClausula As Boolean
        Dim wStr As New StringBuilder

        wStr.AppendLine("SELECT ")
        ' No key columns come back, so each checksum can be tied to its row only through the
        ' filters that were used.
        wStr.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        wStr.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        If Not CdCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_Cartao=@CdCartao")
        End If

        If Not CdPessoaUsuaria = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdTipoCartao = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Cd_TipoCartao=@CdTipoCartao")
        End If

        If Not DtEmissao = #12:00:00 AM# Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If Not NoCupomFiscal = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If Not NoImpressora = 0 Then
            If Not wClausula Then
                wStr.AppendLine("WHERE    ")
                wClausula = True
            Else
                wStr.AppendLine("         And ")
            End If

            wStr.AppendLine("VendaCartaoPorCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de inclusão
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' The parameters here use underscored names, unlike the filter selects, so all nine must
        ' be bound with exactly these names; No_CheckSum from the selects is a computed alias, not
        ' a stored column, so it is not inserted.
        Dim wStr As New StringBuilder

        wStr.AppendLine("INSERT INTO VendaCartaoPorCupomFiscal")
        wStr.AppendLine("           (Cd_Cartao")
        wStr.AppendLine("           ,Cd_PessoaUsuaria")
        wStr.AppendLine("           ,Cd_TipoCartao")
        wStr.AppendLine("           ,Dt_Aprovacao")
        wStr.AppendLine("           ,Dt_Emissao")
        wStr.AppendLine("           ,Ic_Aprovado")
        wStr.AppendLine("           ,Ic_Sincronizado")
        wStr.AppendLine("           ,No_CupomFiscal")
        wStr.AppendLine("           ,No_Impressora)")
        wStr.AppendLine("VALUES")
        wStr.AppendLine("           (@Cd_Cartao")
        wStr.AppendLine("           ,@Cd_PessoaUsuaria")
        wStr.AppendLine("           ,@Cd_TipoCartao")
        wStr.AppendLine("           ,@Dt_Aprovacao")
        wStr.AppendLine("           ,@Dt_Emissao")
        wStr.AppendLine("           ,@Ic_Aprovado")
        wStr.AppendLine("           ,@Ic_Sincronizado")
        wStr.AppendLine("           ,@No_CupomFiscal")
        wStr.AppendLine("           ,@No_Impressora)")
        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de alteração
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Changes only Dt_Aprovacao, Ic_Aprovado and Ic_Sincronizado, so the six key columns
        ' cannot be changed through this statement. If no row matches the keys, zero rows are
        ' affected and no error is raised.
        Dim wStr As New StringBuilder

        wStr.AppendLine("Update VendaCartaoPorCupomFiscal")
        wStr.AppendLine("SET    Dt_Aprovacao = @Dt_Aprovacao")
        wStr.AppendLine("      ,Ic_Aprovado = @Ic_Aprovado")
        wStr.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' Every key is matched by equality, so Dt_Emissao must be bound with the exact stored
        ' value, time included, or nothing matches.
        wStr.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        wStr.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        wStr.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        wStr.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        wStr.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        wStr.AppendLine("       And No_Impressora = @No_Impressora")
        Return wStr.ToString
    End Function

    ''' <summary>
    ''' Gera o comando de SQL de exclusão
    ''' </summary>
    ''' <returns></returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes only the rows that match all six key columns; there is no optional filtering
        ' here, so every parameter must be bound, and a mismatch on any key affects zero rows.
        Dim wStr As New StringBuilder

        wStr.AppendLine("DELETE ")
        wStr.AppendLine("FROM   VendaCartaoPorCupomFiscal")
        wStr.AppendLine("WHERE  Cd_Cartao = @Cd_Cartao")
        wStr.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        wStr.AppendLine("       And Cd_TipoCartao = @Cd_TipoCartao")
        wStr.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        wStr.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        wStr.AppendLine("       And No_Impressora = @No_Impressora")
        Return wStr.ToString
    End Function

#End Region

End Class
