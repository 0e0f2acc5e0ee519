Friend Class FechamentoCartaoBandeiraDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdBandeiraCartao As Integer = 0, Optional CdFechamentoCartao As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As String

        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_BandeiraCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_FechamentoCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Ic_Sincronizado,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Vl_Venda,")
        SQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        ' BINARY_CHECKSUM(*) is computed over every column of the joined row, from both tables,
        ' not just the listed ones. A change to the brand name in BandeiraCartao therefore also
        ' changes No_CheckSum. Different rows can still produce equal checksums.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   FechamentoCartaoBandeira")
        ' Because the join is INNER, a FechamentoCartaoBandeira row without a BandeiraCartao row
        ' for the same person and brand is left out of the result.
        SQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        SQL.AppendLine("")

        ' FoiPrimeiro starts False. The first active filter writes WHERE and sets it, and each
        ' later filter writes And. Keeping this one flag across all three blocks is what stops a
        ' second WHERE from appearing.
        Dim FoiPrimeiro As Boolean
        If CdBandeiraCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If
        If CdFechamentoCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If
        If CdPessoaUsuaria <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Produces exactly the same text as _consultarSQLSelect, with the same zero-means-skip rule,
    ''' but the caller must pass all three codes. The ByRef arguments are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_BandeiraCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_FechamentoCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Ic_Sincronizado,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Vl_Venda,")
        SQL.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   FechamentoCartaoBandeira")
        SQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        SQL.AppendLine("")

        Dim FoiPrimeiro As Boolean
        If CdBandeiraCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdFechamentoCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Unlike the other SELECTs, this one has no join to BandeiraCartao and no checksum column.
    ''' Rows are returned even when no matching brand row exists. The same WHERE logic applies, so
    ''' if all three codes are zero the query matches the whole table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_BandeiraCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Cd_FechamentoCartao,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Ic_Sincronizado,")
        SQL.AppendLine("       FechamentoCartaoBandeira.Vl_Venda")
        SQL.AppendLine("FROM   FechamentoCartaoBandeira")

        Dim FoiPrimeiro As Boolean
        If CdBandeiraCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdFechamentoCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only No_CheckSum, over the same join and filters as _consultarSQLSelect. For the
    ''' same row, the value here and the No_CheckSum read earlier through the full SELECT are
    ''' computed over the same columns, so comparing them shows whether the joined data has changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBandeiraCartao As Integer, ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT ")
        ' Because of the INNER JOIN below, a row whose brand row is missing yields no result here,
        ' even if the FechamentoCartaoBandeira row itself exists.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   FechamentoCartaoBandeira")
        SQL.AppendLine("       INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        SQL.AppendLine("                                AND BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        SQL.AppendLine("")

        Dim FoiPrimeiro As Boolean
        If CdBandeiraCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdFechamentoCartao <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_FechamentoCartao=@CdFechamentoCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If FoiPrimeiro = False Then
                SQL.AppendLine("WHERE    ")
                FoiPrimeiro = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("FechamentoCartaoBandeira.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO FechamentoCartaoBandeira")
        SQL.AppendLine("           (Cd_BandeiraCartao")
        SQL.AppendLine("           ,Cd_FechamentoCartao")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Vl_Venda)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_BandeiraCartao")
        SQL.AppendLine("           ,@Cd_FechamentoCartao")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Vl_Venda)")
        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado and Vl_Venda are rewritten. The three codes serve purely as the match
    ''' condition, so changing a key means a delete followed by an insert. If no row matches,
    ''' nothing changes and no error is raised by the statement itself.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update FechamentoCartaoBandeira")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Venda = @Vl_Venda")
        SQL.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        SQL.AppendLine("       And Cd_FechamentoCartao = @Cd_FechamentoCartao")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString()
    End Function

    ''' <summary>
    ''' Matches on all three codes together, each required. Unlike the SELECT builders, no code can
    ''' be left out to widen the delete.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   FechamentoCartaoBandeira")
        SQL.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        SQL.AppendLine("       And Cd_FechamentoCartao = @Cd_FechamentoCartao")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarFechamentoCartaoBandeiraSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT   BandeiraCartao.Nm_BandeiraCartao,")
        strSQL.AppendLine("         FechamentoCartaoBandeira.Cd_PessoaUsuaria,")
        strSQL.AppendLine("         FechamentoCartaoBandeira.Cd_FechamentoCartao,")
        strSQL.AppendLine("         FechamentoCartaoBandeira.Cd_BandeiraCartao,")
        strSQL.AppendLine("         FechamentoCartaoBandeira.Vl_Venda")
        strSQL.AppendLine("FROM     FechamentoCartaoBandeira")
        strSQL.AppendLine("         INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        strSQL.AppendLine("                    AND BandeiraCartao.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        strSQL.AppendLine("WHERE    FechamentoCartaoBandeira.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("         AND FechamentoCartaoBandeira.Cd_FechamentoCartao = @CdFechamentoCartao")
        ' Rows come back sorted alphabetically by brand name, not by Cd_BandeiraCartao. Rows with
        ' equal names have no defined order between them.
        strSQL.AppendLine("ORDER BY BandeiraCartao.Nm_BandeiraCartao")

        Return strSQL.ToString
    End Function

End Class
