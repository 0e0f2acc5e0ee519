' Builds parameterized SQL for the RelatorioFavorito table, whose rows are identified by
' Cd_PessoaUsuaria, Cd_Relatorio and Cd_Usuario together. The read functions share one filter
' pattern: each nonzero code adds a condition, the first one opening WHERE and later ones joined
' with And, bound through @CdPessoaUsuaria, @CdRelatorio and @CdUsuario. The write statements
' instead match all three key columns through underscored names such as @Cd_PessoaUsuaria, so the
' caller binds different parameter names for reads and writes. Nothing runs here; each function
' only returns text.
Imports System.Text

Friend Class RelatorioFavoritoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder
        Return sql.ToString

    End Function


    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = Nothing,
                                               Optional CdRelatorio As Int32 = Nothing,
                                               Optional CdUsuario As Int32 = Nothing) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelatorioFavorito.Cd_PessoaUsuaria,")
        sql.AppendLine("       RelatorioFavorito.Cd_Relatorio,")
        sql.AppendLine("       RelatorioFavorito.Cd_Usuario,")
        sql.AppendLine("       RelatorioFavorito.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) hashes the row's columns, and _obterNoCheckSumSQLSelect reads the
        ' same single table, so an unchanged row gives the same No_CheckSum from both.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RelatorioFavorito")

        ' Tracks whether WHERE has been written; it starts False, so only the first active filter
        ' opens the clause and each later one is prefixed with And.
        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Relatorio=@CdRelatorio")
        End If

        If CdUsuario <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Usuario=@CdUsuario")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' The codes are passed ByRef but only read, never assigned, so the caller's variables stay as
    ''' they were; the filters follow the same rules as _consultarSQLSelect, including skipping
    ''' codes equal to 0.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                           ByRef CdRelatorio As Int32,
                                           ByRef CdUsuario As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelatorioFavorito.Cd_PessoaUsuaria,")
        sql.AppendLine("       RelatorioFavorito.Cd_Relatorio,")
        sql.AppendLine("       RelatorioFavorito.Cd_Usuario,")
        sql.AppendLine("       RelatorioFavorito.Ic_Sincronizado,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RelatorioFavorito")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Relatorio=@CdRelatorio")
        End If

        If CdUsuario <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Usuario=@CdUsuario")
        End If

        Return sql.ToString

    End Function
    ''' <summary>
    ''' Uses the same filters as the reads above but leaves out the checksum column, so the caller
    ''' gets only the stored columns of any matching row.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                            ByRef CdRelatorio As Int32,
                                            ByRef CdUsuario As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       RelatorioFavorito.Cd_PessoaUsuaria,")
        sql.AppendLine("       RelatorioFavorito.Cd_Relatorio,")
        sql.AppendLine("       RelatorioFavorito.Cd_Usuario,")
        sql.AppendLine("       RelatorioFavorito.Ic_Sincronizado")
        sql.AppendLine("FROM   RelatorioFavorito")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Relatorio=@CdRelatorio")
        End If

        If CdUsuario <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Usuario=@CdUsuario")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum of matching rows; when all three codes are 0 there is no WHERE, so
    ''' it gives one checksum per row of the table instead of a single value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32,
                                                     ByRef CdRelatorio As Int32,
                                                     ByRef CdUsuario As Int32) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   RelatorioFavorito")

        Dim where As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Relatorio=@CdRelatorio")
        End If

        If CdUsuario <> Nothing Then
            If Not where Then
                sql.AppendLine("WHERE    ")
                where = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("RelatorioFavorito.Cd_Usuario=@CdUsuario")
        End If

        Return sql.ToString

    End Function

    ''' <summary>
    ''' All four columns, including the three key codes, come from parameters, so the caller
    ''' supplies the full key of the new row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO RelatorioFavorito")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_Relatorio")
        sql.AppendLine("           ,Cd_Usuario")
        sql.AppendLine("           ,Ic_Sincronizado)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_Relatorio")
        sql.AppendLine("           ,@Cd_Usuario")
        sql.AppendLine("           ,@Ic_Sincronizado)")

        Return sql.ToString

    End Function


    ''' <summary>
    ''' Ic_Sincronizado is the only non-key column, so it is the only one set; the three key
    ''' parameters pick the rows whose codes all match, and a key that matches nothing updates zero
    ''' rows.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update RelatorioFavorito")
        sql.AppendLine("Set    Ic_Sincronizado =@Ic_Sincronizado")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        sql.AppendLine("       And Cd_Usuario = @Cd_Usuario")
        Return sql.ToString

    End Function

    ''' <summary>
    ''' Removes rows matching all three codes; unlike in the reads, no code is optional here, so
    ''' each parameter must be bound even when its value is 0.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   RelatorioFavorito")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        sql.AppendLine("       And Cd_Usuario = @Cd_Usuario")

        Return sql.ToString

    End Function

End Class
