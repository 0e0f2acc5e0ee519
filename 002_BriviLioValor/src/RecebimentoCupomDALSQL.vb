' Builds the SQL text that other code runs against the RecebimentoCupom table and its entry in
' CheckSumTabela. Every function only returns a string; callers create the command and bind
' parameters whose names match the placeholders. The filtering selects add a condition only for
' each argument that differs from its type's default, so callers must bind exactly those
' parameters. Those filters use names such as @CdPessoaUsuaria, while insert, update, delete and
' the PAF statements use @Cd_PessoaUsuaria, so the two families need different parameter names.
' The PAF functions pair an update that stores a checksum or count with a select that returns the
' difference from the stored value.
Imports System.Text

Friend Class RecebimentoCupomDALSQL
#Region "Consultar"

    ''' <summary>
    ''' Returns an empty string, because nothing is appended to the builder before ToString.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sqlSelectCamposIdentificador As New Text.StringBuilder
        Return sqlSelectCamposIdentificador.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                                               Optional ByVal DtEmissao As Date = Nothing,
                                               Optional ByVal NoCupomFiscal As Integer = Nothing,
                                               Optional ByVal NoImpressora As Byte = Nothing,
                                               Optional ByVal NoRecebimento As Integer = Nothing) As String

        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT ")
        sqlSelect.AppendLine("       RecebimentoCupom.Cd_PessoaUsuaria,")
        sqlSelect.AppendLine("       RecebimentoCupom.Dt_Emissao,")
        sqlSelect.AppendLine("       RecebimentoCupom.Ic_Sincronizado,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_CupomFiscal,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Impressora,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Recebimento,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over every column of the row, including
        ' columns not listed here, and comes back as No_CheckSum.
        sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")

        ' A Boolean starts as False, so the first active filter writes WHERE and each later one
        ' writes And. The conditions always appear in the fixed order of the If blocks below,
        ' whatever order the caller thinks of them in.
        Dim adicionouWhere As Boolean
        ' Comparing an Integer with Nothing means comparing with 0, so a real value of 0 can never
        ' be used as a filter; it is treated as "no filter".
        If CdPessoaUsuaria <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Date Nothing is 1/1/0001 00:00. The column is matched by exact equality, so the bound
        ' value must carry the same time part as the stored one.
        If DtEmissao <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_CupomFiscal=@NoCupomFiscal")
        End If
        ' Byte ranges 0 to 255 and Nothing is 0, so printer 0 cannot be selected by this filter.
        If NoImpressora <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Impressora=@NoImpressora")
        End If
        If NoRecebimento <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Recebimento=@NoRecebimento")
        End If

        Return sqlSelect.ToString

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but every argument is required. The arguments
    ''' are ByRef yet only read, never assigned. Callers pass 0 or Nothing for each filter they want
    ''' skipped.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As String
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT ")
        sqlSelect.AppendLine("       RecebimentoCupom.Cd_PessoaUsuaria,")
        sqlSelect.AppendLine("       RecebimentoCupom.Dt_Emissao,")
        sqlSelect.AppendLine("       RecebimentoCupom.Ic_Sincronizado,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_CupomFiscal,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Impressora,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Recebimento,")
        sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Impressora=@NoImpressora")
        End If
        If NoRecebimento <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Recebimento=@NoRecebimento")
        End If

        Return sqlSelect.ToString
    End Function

    ''' <summary>
    ''' Same filter rules, but the checksum column is left out and the date filter compares calendar
    ''' days instead of exact timestamps.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As String
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT ")
        sqlSelect.AppendLine("       RecebimentoCupom.Cd_PessoaUsuaria,")
        sqlSelect.AppendLine("       RecebimentoCupom.Dt_Emissao,")
        sqlSelect.AppendLine("       RecebimentoCupom.Ic_Sincronizado,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_CupomFiscal,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Impressora,")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Recebimento")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            ' Convert(Date, ...) drops the time of the stored value. A row emitted at any hour on
            ' a day therefore matches when @DtEmissao holds that day with no time part.
            sqlSelect.AppendLine("Convert(Date,RecebimentoCupom.Dt_Emissao) =@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Impressora=@NoImpressora")
        End If
        If NoRecebimento <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Recebimento=@NoRecebimento")
        End If

        Return sqlSelect.ToString
    End Function
    ''' <summary>
    ''' Returns only the row checksum for the filtered rows, with the same WHERE rules and exact
    ''' date equality as _consultarSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte, ByRef NoRecebimento As Integer) As String
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT ")

        ' With every argument at its default, this yields one checksum per row of the table.
        sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Impressora=@NoImpressora")
        End If
        If NoRecebimento <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Recebimento=@NoRecebimento")
        End If

        Return sqlSelect.ToString
    End Function

#End Region

#Region "Manipular"
    ''' <summary>
    ''' All six columns are listed, so callers bind all six underscore-named parameters, including
    ''' Ic_Sincronizado, on every insert.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sqlInsert As New Text.StringBuilder
        sqlInsert.AppendLine("INSERT INTO RecebimentoCupom")
        sqlInsert.AppendLine("           (Cd_PessoaUsuaria")
        sqlInsert.AppendLine("           ,Dt_Emissao")
        sqlInsert.AppendLine("           ,Ic_Sincronizado")
        sqlInsert.AppendLine("           ,No_CupomFiscal")
        sqlInsert.AppendLine("           ,No_Impressora")
        sqlInsert.AppendLine("           ,No_Recebimento)")
        sqlInsert.AppendLine("VALUES")
        sqlInsert.AppendLine("           (@Cd_PessoaUsuaria")
        sqlInsert.AppendLine("           ,@Dt_Emissao")
        sqlInsert.AppendLine("           ,@Ic_Sincronizado")
        sqlInsert.AppendLine("           ,@No_CupomFiscal")
        sqlInsert.AppendLine("           ,@No_Impressora")
        sqlInsert.AppendLine("           ,@No_Recebimento)")
        Return sqlInsert.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado changes. The row is found by the five columns Cd_PessoaUsuaria,
    ''' Dt_Emissao, No_CupomFiscal, No_Impressora and No_Recebimento. Each must equal its parameter
    ''' exactly, so the date must match to the stored time. If no row matches, the statement
    ''' succeeds and changes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sqlUpdate As New Text.StringBuilder
        sqlUpdate.AppendLine("Update RecebimentoCupom")
        sqlUpdate.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sqlUpdate.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlUpdate.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sqlUpdate.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sqlUpdate.AppendLine("       And No_Impressora = @No_Impressora")
        sqlUpdate.AppendLine("       And No_Recebimento = @No_Recebimento")
        Return sqlUpdate.ToString
    End Function

    ''' <summary>
    ''' Uses the same five-column match as the update. SQL Server rejects the statement if any of
    ''' the five parameters is not bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sqlDelete As New Text.StringBuilder
        sqlDelete.AppendLine("DELETE ")
        sqlDelete.AppendLine("FROM   RecebimentoCupom")
        sqlDelete.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlDelete.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sqlDelete.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sqlDelete.AppendLine("       And No_Impressora = @No_Impressora")
        sqlDelete.AppendLine("       And No_Recebimento = @No_Recebimento")
        Return sqlDelete.ToString
    End Function
#End Region

#Region "PAF"
    ''' <summary>
    ''' Stores in No_CheckSumPAF a checksum over a fixed string literal and Ic_Sincronizado for one
    ''' row. The expression must stay identical to the one in
    ''' _selectValidarCheckSumDeRegistroPAFSQL, or validation stops returning 0 for unchanged rows.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("Update RecebimentoCupom")
        sqlSelect.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        sqlSelect.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlSelect.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sqlSelect.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sqlSelect.AppendLine("       And No_Impressora = @No_Impressora")
        sqlSelect.AppendLine("       And No_Recebimento = @No_Recebimento")
        Return sqlSelect.ToString
    End Function

    ''' <summary>
    ''' Writes the current row count of RecebimentoCupom into the CheckSumTabela row named
    ''' 'RecebimentoCupom'. For example, 12 rows store 12. If that CheckSumTabela row does not
    ''' exist, nothing is updated, and no row is created.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        'Tabela: RecebimentoCupom 
        '-----------------------------------------------------------------------------------------
        Dim sqlSelect As New Text.StringBuilder

        sqlSelect.AppendLine("UPDATE CheckSumTabela")
        ' Count(*) already returns 0 on an empty table, so the stored value there is 0.
        sqlSelect.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RecebimentoCupom)")
        sqlSelect.AppendLine("WHERE  Nm_Tabela = 'RecebimentoCupom'")

        Return sqlSelect.ToString
    End Function
    ''' <summary>
    ''' An aggregate without GROUP BY always returns one row. It holds the current count minus the
    ''' stored count: 14 rows against a stored 12 gives 2. A result of 0 means the count equals the
    ''' last value written by _selectUpDateCheckSumDeTabelaPAFSQL. If the CheckSumTabela row is
    ''' missing, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        'Tabela: RecebimentoCupom 
        '-----------------------------------------------------------------------------------------
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sqlSelect.AppendLine("                             FROM   CheckSumTabela")
        sqlSelect.AppendLine("                            WHERE  Nm_Tabela = 'RecebimentoCupom') As Qt_DiferencaCheckSum")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        Return sqlSelect.ToString
    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        'Tabela: RecebimentoCupom 
        '-----------------------------------------------------------------------------------------
        Dim sqlSelect As New Text.StringBuilder
        ' Returns the stored checksum minus a fresh one built from the same expression. The result
        ' is 0 when Ic_Sincronizado has not changed since the last run of
        ' _selectUpDateCheckSumDeRegistroPAFSQL. It is NULL when No_ChecksumPAF was never set. No
        ' row comes back when the key matches nothing.
        sqlSelect.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Ic_Sincronizado)")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        sqlSelect.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sqlSelect.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sqlSelect.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sqlSelect.AppendLine("       And No_Impressora = @No_Impressora")
        sqlSelect.AppendLine("       And No_Recebimento = @No_Recebimento")
        Return sqlSelect.ToString
    End Function
#End Region

#Region "Token"
    ''' <summary>
    ''' Returns No_Recebimento for the rows matching up to four filters. There is no No_Recebimento
    ''' filter, so one coupon can yield several rows. An empty result means no match. Unlike
    ''' _existeSQLSelect, the date is compared by exact equality here.
    ''' </summary>
    Friend Shared Function _existeRecebimentoSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim sqlSelect As New Text.StringBuilder
        sqlSelect.AppendLine("SELECT ")
        sqlSelect.AppendLine("       RecebimentoCupom.No_Recebimento")
        sqlSelect.AppendLine("FROM   RecebimentoCupom")
        Dim adicionouWhere As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEmissao <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.Dt_Emissao=@DtEmissao")
        End If
        If NoCupomFiscal <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_CupomFiscal=@NoCupomFiscal")
        End If
        If NoImpressora <> Nothing Then
            If Not adicionouWhere Then
                sqlSelect.AppendLine("WHERE    ")
                adicionouWhere = True
            Else
                sqlSelect.AppendLine("         And ")
            End If
            sqlSelect.AppendLine("RecebimentoCupom.No_Impressora=@NoImpressora")
        End If

        Return sqlSelect.ToString
    End Function
#End Region

End Class
