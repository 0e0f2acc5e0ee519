Class AcumuloFidelidadeAdministradoraCupomFiscalDALSQL


    ''' <summary>
    ''' Nothing is appended to the builder, so this always returns an empty string.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New System.Text.StringBuilder
        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtEmissao As DateTime = Nothing, Optional ByVal NoCupomFiscal As Integer = 0, Optional ByVal NoImpressora As Byte = 0) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Ic_Sincronizado,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_BDFezAtualizacao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora,")
        ' BINARY_CHECKSUM(*) is computed over all columns of each returned row.
        ' _obterNoCheckSumSQLSelect uses the same expression, so both builders yield the same
        ' No_CheckSum for the same row.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraCupomFiscal")

        ' This flag starts False as the Boolean default. It switches to True after the first
        ' WHERE, so every later predicate is joined with And. The order of the If blocks fixes the
        ' order of the predicates in the text.
        Dim bExistiuWhere As Boolean

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' For a DateTime, Nothing is DateTime.MinValue, so only that exact value skips the date
        ' filter. Any other value adds an exact equality test, which includes the time of day.
        If DtEmissao <> Nothing Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same column list, checksum and filter logic as _consultarSQLSelect, but every
    ''' argument is required. The arguments are declared ByRef, yet this method only reads them. If
    ''' all five are non-default, the WHERE tests the same five columns that the UPDATE and DELETE
    ''' statements match on. If all are zero or MinValue, the result is still an unfiltered SELECT
    ''' of the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Ic_Sincronizado,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_BDFezAtualizacao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraCupomFiscal")

        Dim bExistiuWhere As Boolean

        ' Each block repeats the same rule: compare against the default, then emit WHERE or And,
        ' then the predicate. A new key column needs a block in the same form, or the WHERE/And
        ' sequence breaks.
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter rules as the other SELECT builders but returns only the seven table
    ''' columns, without No_CheckSum. The ByRef arguments are read, never assigned.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.Ic_Sincronizado,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_BDFezAtualizacao,")
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal,")
        ' This is the last column before FROM, so it has no trailing comma. Adding a column after
        ' it needs a comma here, or the statement will not parse.
        sql.AppendLine("       AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraCupomFiscal")

        Dim bExistiuWhere As Boolean

        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum column, one value per matching row, under the same
    ''' default-skipping filter rules. With all keys at their defaults it returns one checksum per
    ''' row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As DateTime, ByRef NoCupomFiscal As Integer, ByRef NoImpressora As Byte) As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraCupomFiscal")

        Dim bExistiuWhere As Boolean

        ' The predicates and parameter names here match _obterSQLSelect exactly, so the same bound
        ' parameters can be reused for both statements.
        If CdAcumuloFidelidadeAdministradora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_AcumuloFidelidadeAdministradora=@CdAcumuloFidelidadeAdministradora")
        End If

        If CdPessoaUsuaria <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtEmissao <> Nothing Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.Dt_Emissao=@DtEmissao")
        End If

        If NoCupomFiscal <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_CupomFiscal=@NoCupomFiscal")
        End If

        If NoImpressora <> 0 Then
            If bExistiuWhere = False Then
                sql.AppendLine("WHERE    ")
                bExistiuWhere = True
            Else
                sql.AppendLine("         And ")
            End If

            sql.AppendLine("AcumuloFidelidadeAdministradoraCupomFiscal.No_Impressora=@NoImpressora")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("INSERT INTO AcumuloFidelidadeAdministradoraCupomFiscal")
        ' The column list and the VALUES list pair up by position. A column added to one list must
        ' go in the same place in the other, or values land in the wrong columns.
        sql.AppendLine("           (Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Dt_Emissao")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_BDFezAtualizacao")
        sql.AppendLine("           ,No_CupomFiscal")
        sql.AppendLine("           ,No_Impressora)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Dt_Emissao")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_BDFezAtualizacao")
        sql.AppendLine("           ,@No_CupomFiscal")
        sql.AppendLine("           ,@No_Impressora)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado and No_BDFezAtualizacao are changed; the five key columns are never
    ''' rewritten. Unlike the SELECT builders, the WHERE always tests all five keys, so all seven
    ''' parameters must be bound even when a key is 0.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("Update AcumuloFidelidadeAdministradoraCupomFiscal")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        sql.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' This is an exact equality on the emission date and time. A value that differs only in
        ' its time part will match no row.
        sql.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sql.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' The WHERE is fixed to all five key columns, so only rows that match the full key are
    ''' removed. All five underscored parameters must be bound, because nothing here skips a
    ''' predicate when a value is zero.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New System.Text.StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   AcumuloFidelidadeAdministradoraCupomFiscal")
        sql.AppendLine("WHERE  Cd_AcumuloFidelidadeAdministradora = @Cd_AcumuloFidelidadeAdministradora")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Emissao = @Dt_Emissao")
        sql.AppendLine("       And No_CupomFiscal = @No_CupomFiscal")
        sql.AppendLine("       And No_Impressora = @No_Impressora")

        Return sql.ToString
    End Function

End Class
