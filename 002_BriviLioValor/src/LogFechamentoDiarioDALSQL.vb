' Builds SQL Server command text for the LogFechamentoDiario table and runs nothing itself. Each
' shared method returns one statement as a string. The select builders share one pattern: a fixed
' column list, then a WHERE clause assembled only from the key arguments that differ from their
' default. The caller binds @CdPessoaUsuaria and @DtEdicao only for filters that were appended.
' Insert, update and delete use fixed text whose parameters carry underscores (@Cd_PessoaUsuaria,
' @Dt_Edicao), so the caller must name parameters differently for each kind of statement. A row is
' identified by the pair Cd_PessoaUsuaria plus Dt_Edicao.
Imports BriviLio.Valor.Comum

Class LogFechamentoDiarioDALSQL

#Region "Consultar"
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New Text.StringBuilder
        Return sql.ToString
    End Function

    ''' <summary>
    ''' An omitted argument stays at Nothing, which is 0 for Int32 and the minimum date for Date.
    ''' Passing 0 or that date therefore also drops the filter, and with neither filter the query
    ''' returns every row. Example: CdPessoaUsuaria 7 with DtEdicao left out gives "WHERE" followed
    ''' only by the Cd_PessoaUsuaria condition.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing, _
                                                Optional DtEdicao As Date = Nothing) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogFechamentoDiario.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogFechamentoDiario.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_Edicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoCaixa,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoFiscal,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoGerencial,")
        ' BINARY_CHECKSUM(*) hashes every column of the row into No_CheckSum. A caller can compare
        ' it with a later read to see whether the row changed in between.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogFechamentoDiario")
        ' Diretiva starts False and records whether WHERE has been written. The first appended
        ' condition opens the clause and any later one is joined with And.
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Example: when both keys are given, Diretiva is already True here, so the text ends
        ' "WHERE Cd_PessoaUsuaria=@CdPessoaUsuaria And Dt_Edicao=@DtEdicao", spread over several
        ' lines.
        If DtEdicao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Dt_Edicao=@DtEdicao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Consultar"
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both keys are required; the ByRef values
    ''' are only read. A zero code or default date still removes its condition, so the statement can
    ''' match more than one row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef DtEdicao As Date) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogFechamentoDiario.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogFechamentoDiario.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_Edicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoCaixa,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoFiscal,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoGerencial,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogFechamentoDiario")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEdicao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Dt_Edicao=@DtEdicao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect but drops the No_CheckSum column, so only the
    ''' table's own columns come back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef DtEdicao As Date) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogFechamentoDiario.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogFechamentoDiario.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_Edicao,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoCaixa,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoFiscal,")
        sql.AppendLine("       LogFechamentoDiario.Dt_FechamentoGerencial")
        sql.AppendLine("FROM   LogFechamentoDiario")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEdicao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Dt_Edicao=@DtEdicao")
        End If
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the row checksum under the same filters, in the same form as the No_CheckSum
    ''' column of the full selects, so the two values can be compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef DtEdicao As Date) As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogFechamentoDiario")
        Dim Diretiva As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DtEdicao <> Nothing Then
            If Not Diretiva Then
                sql.AppendLine("WHERE    ")
                Diretiva = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogFechamentoDiario.Dt_Edicao=@DtEdicao")
        End If
        Return sql.ToString
    End Function

#End Region

#Region "Inserir"
    ''' <summary>
    ''' Every column, including both key columns, comes from a parameter named with underscores,
    ''' unlike the select filters.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("INSERT INTO LogFechamentoDiario")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_UsuarioEdicao")
        sql.AppendLine("           ,Dt_Edicao")
        sql.AppendLine("           ,Dt_FechamentoCaixa")
        sql.AppendLine("           ,Dt_FechamentoFiscal")
        sql.AppendLine("           ,Dt_FechamentoGerencial)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_UsuarioEdicao")
        sql.AppendLine("           ,@Dt_Edicao")
        sql.AppendLine("           ,@Dt_FechamentoCaixa")
        sql.AppendLine("           ,@Dt_FechamentoFiscal")
        sql.AppendLine("           ,@Dt_FechamentoGerencial)")
        Return sql.ToString
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' The key columns appear only in WHERE, so this changes the editing user and the three closing
    ''' dates but never moves a row to another key. If no row matches, nothing changes.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("Update LogFechamentoDiario")
        sql.AppendLine("SET    Cd_UsuarioEdicao = @Cd_UsuarioEdicao")
        sql.AppendLine("      ,Dt_FechamentoCaixa = @Dt_FechamentoCaixa")
        sql.AppendLine("      ,Dt_FechamentoFiscal = @Dt_FechamentoFiscal")
        sql.AppendLine("      ,Dt_FechamentoGerencial = @Dt_FechamentoGerencial")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Edicao = @Dt_Edicao")
        Return sql.ToString
    End Function
#End Region

#Region "Deletar"
    ''' <summary>
    ''' Has no optional parts, so both key parameters must always be bound. Only rows matching both
    ''' are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogFechamentoDiario")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Dt_Edicao = @Dt_Edicao")
        Return Sql.ToString
    End Function
#End Region

End Class
