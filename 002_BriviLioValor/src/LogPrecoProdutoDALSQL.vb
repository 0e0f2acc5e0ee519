' Builds SQL Server command text for the LogPrecoProduto table and returns it as strings; none of
' these methods runs a query or binds values. The select builders share one pattern: a fixed
' column list, then an optional WHERE in which each non-default argument adds one predicate joined
' by And. The caller must add a parameter for each predicate emitted, under the names used there,
' such as @CdProduto. Insert, update and delete use underscored names such as @Cd_Produto and
' locate a row by Cd_PessoaUsuaria, Cd_Produto and Dt_Edicao, so one parameter list cannot serve
' both groups. Every method starts its own StringBuilder and shares no state.
Imports System.Text
Imports BriviLio.Valor.Comum

Friend Class LogPrecoProdutoDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdProduto As Integer = 0,
                                               Optional CdUsuarioEdicao As Integer = 0,
                                               Optional DtEdicao As Date = Nothing) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogPrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogPrecoProduto.Cd_Produto,")
        sql.AppendLine("       LogPrecoProduto.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogPrecoProduto.Dt_Edicao,")
        sql.AppendLine("       LogPrecoProduto.Vl_Preco,")
        ' SQL Server computes BINARY_CHECKSUM(*) over all columns of each row and returns it as
        ' No_CheckSum next to the data.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogPrecoProduto")

        ' The flag starts False, as a Boolean's default. The first active filter therefore writes
        ' WHERE, and each later one writes And before its predicate.
        Dim temWhere As Boolean


        If CdPessoaUsuaria <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_Produto=@CdProduto")
        End If

        If CdUsuarioEdicao <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_UsuarioEdicao=@CdUsuarioEdicao")
        End If

        ' Comparing a Date with Nothing compares it with the Date default value, so only an
        ' explicitly set date adds this predicate. The test is equality with the bound value, not
        ' a range.
        If DtEdicao <> Nothing Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Dt_Edicao=@DtEdicao")
        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same column list and filter chain as _consultarSQLSelect but has no
    ''' Cd_UsuarioEdicao filter, so it narrows only by the three columns the update and delete
    ''' builders use to locate a row. The ByRef arguments are only read. If all three are zero or
    ''' default, no WHERE is written and every row comes back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdProduto As Integer,
                                           ByRef DtEdicao As Date) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogPrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogPrecoProduto.Cd_Produto,")
        sql.AppendLine("       LogPrecoProduto.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogPrecoProduto.Dt_Edicao,")
        sql.AppendLine("       LogPrecoProduto.Vl_Preco,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogPrecoProduto")

        Dim temWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_Produto=@CdProduto")
        End If

        If DtEdicao <> Nothing Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Dt_Edicao=@DtEdicao")
        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the same three-column filter as _obterSQLSelect but returns only the five data
    ''' columns, without the computed checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdProduto As Integer,
                                            ByRef DtEdicao As Date) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogPrecoProduto.Cd_PessoaUsuaria,")
        sql.AppendLine("       LogPrecoProduto.Cd_Produto,")
        sql.AppendLine("       LogPrecoProduto.Cd_UsuarioEdicao,")
        sql.AppendLine("       LogPrecoProduto.Dt_Edicao,")
        sql.AppendLine("       LogPrecoProduto.Vl_Preco")
        sql.AppendLine("FROM   LogPrecoProduto")

        Dim temWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_Produto=@CdProduto")
        End If

        If DtEdicao <> Nothing Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Dt_Edicao=@DtEdicao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the No_CheckSum value for the rows matching the three-column filter, so a row's
    ''' checksum can be read without its data.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdProduto As Integer,
                                                     ByRef DtEdicao As Date) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogPrecoProduto")

        Dim temWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdProduto <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Cd_Produto=@CdProduto")
        End If

        If DtEdicao <> Nothing Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogPrecoProduto.Dt_Edicao=@DtEdicao")
        End If

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO LogPrecoProduto")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Produto")
        sql.AppendLine("           ,Cd_UsuarioEdicao")
        sql.AppendLine("           ,Dt_Edicao")
        sql.AppendLine("           ,Vl_Preco)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Produto")
        sql.AppendLine("           ,@Cd_UsuarioEdicao")
        sql.AppendLine("           ,@Dt_Edicao")
        sql.AppendLine("           ,@Vl_Preco)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Changes only Cd_UsuarioEdicao and Vl_Preco. The three WHERE columns locate the row and are
    ''' never rewritten, and a row whose Dt_Edicao differs from the bound value is left untouched.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update LogPrecoProduto")
        sql.AppendLine("SET    Cd_UsuarioEdicao = @Cd_UsuarioEdicao")
        sql.AppendLine("      ,Vl_Preco = @Vl_Preco")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        sql.AppendLine("       And Dt_Edicao = @Dt_Edicao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Deletes by the same three-column match as the update. None of the three predicates is
    ''' optional here, so all three parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogPrecoProduto")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Produto = @Cd_Produto")
        sql.AppendLine("       And Dt_Edicao = @Dt_Edicao")

        Return sql.ToString
    End Function
End Class
