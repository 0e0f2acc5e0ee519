' Builds the SQL Server command texts for the LocalRelatorioMostrado table, each returned as a
' string for the caller to run with its own parameters. The three SELECT builders share one
' pattern: a fixed column list, then a WHERE clause that holds only the filters whose argument is
' non-zero or non-blank. The INSERT, UPDATE and DELETE texts are fixed. They use the key
' Cd_PessoaUsuaria, Cd_Relatorio and Ds_LocalRelatorio, and expect parameters named with
' underscores, unlike the SELECT filters.
Imports System.Text

''' <summary>
''' Classe que irá conter as procedures de manipulação de dados com SQL
''' </summary> 
Class LocalRelatorioMostradoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sqlSelect As New StringBuilder

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Builds a filtered SELECT over every column plus a BINARY_CHECKSUM(*) of each row returned as
    ''' No_CheckSum. Any change to any column of a row changes that value. Each optional argument
    ''' left at its default adds no condition. With every argument at its default, the text has no
    ''' WHERE and reads the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdRelatorio As Integer = 0,
                                               Optional DsLocalRelatorio As String = "") As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05,")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LocalRelatorioMostrado")

        ' Starts False. The first active filter writes WHERE and sets it, and every later filter
        ' writes And first. This keeps the clause valid whatever subset of filters is present.
        Dim _and As Boolean

        ' Zero is the "no filter" marker, so a row whose Cd_PessoaUsuaria is 0 cannot be selected
        ' through this argument.
        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            ' The caller must bind a parameter named @CdPessoaUsuaria (no underscore), and only
            ' when the argument was non-zero, because the name appears in the text only then.
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_Relatorio=@CdRelatorio")
        End If

        ' A value of only spaces counts as empty and adds no filter. Trim is called on the
        ' argument directly, so it must not be Nothing.
        If DsLocalRelatorio.Trim() <> "" Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            ' Only the column is upper-cased and no wildcards are added here. The caller must pass
            ' an upper-case pattern, with any % it wants, for a case-insensitive partial match.
            _sqlSelect.AppendLine("Upper(LocalRelatorioMostrado.Ds_LocalRelatorio) Like @DsLocalRelatorio")
        End If

        ' For example, CdPessoaUsuaria = 7, CdRelatorio = 0 and DsLocalRelatorio = "VENDA%" give a
        ' text ending in WHERE, the Cd_PessoaUsuaria test, then And and the Upper(...) Like test.
        ' The caller then binds @CdPessoaUsuaria and @DsLocalRelatorio only.
        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Produces exactly the same text as _consultarSQLSelect, with the same zero and blank rules.
    ''' The arguments are ByRef but are only read, so the caller's variables are left unchanged.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdRelatorio As Integer,
                                           ByRef DsLocalRelatorio As String) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05,")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LocalRelatorioMostrado")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_Relatorio=@CdRelatorio")
        End If

        If DsLocalRelatorio.Trim() <> "" Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("Upper(LocalRelatorioMostrado.Ds_LocalRelatorio) Like @DsLocalRelatorio")
        End If

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Same filters as the other builders, but the column list ends at Ic_UtilizadoSistema05 with
    ''' no No_CheckSum column. Code reading this result must not look for that field.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdRelatorio As Integer,
                                            ByRef DsLocalRelatorio As String) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_PessoaUsuaria,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Cd_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_LocalRelatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ds_Relatorio,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema01,")
        _sqlSelect.AppendLine("       LocalRelatorioMostrado.Ic_UtilizadoSistema05")
        _sqlSelect.AppendLine("FROM   LocalRelatorioMostrado")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_Relatorio=@CdRelatorio")
        End If

        If DsLocalRelatorio.Trim() <> "" Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("Upper(LocalRelatorioMostrado.Ds_LocalRelatorio) Like @DsLocalRelatorio")
        End If

        Return _sqlSelect.ToString()

    End Function

    ''' <summary>
    ''' Returns only the per-row BINARY_CHECKSUM(*) for the matching rows, so a caller can compare
    ''' it with a No_CheckSum read earlier by _consultarSQLSelect or _obterSQLSelect without
    ''' fetching the columns.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdRelatorio As Integer,
                                                     ByRef DsLocalRelatorio As String) As String

        Dim _sqlSelect As New StringBuilder

        _sqlSelect.AppendLine("SELECT ")
        _sqlSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sqlSelect.AppendLine("FROM   LocalRelatorioMostrado")

        Dim _and As Boolean

        If CdPessoaUsuaria <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdRelatorio <> 0 Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("LocalRelatorioMostrado.Cd_Relatorio=@CdRelatorio")
        End If

        If DsLocalRelatorio.Trim() <> "" Then
            If _and = False Then
                _sqlSelect.AppendLine("WHERE    ")
                _and = True
            Else
                _sqlSelect.AppendLine("         And ")
            End If
            _sqlSelect.AppendLine("Upper(LocalRelatorioMostrado.Ds_LocalRelatorio) Like @DsLocalRelatorio")
        End If

        Return _sqlSelect.ToString()

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim _sqlInsert As New StringBuilder

        _sqlInsert.AppendLine("INSERT INTO LocalRelatorioMostrado")
        _sqlInsert.AppendLine("           (Cd_PessoaUsuaria")
        _sqlInsert.AppendLine("           ,Cd_Relatorio")
        _sqlInsert.AppendLine("           ,Ds_LocalRelatorio")
        _sqlInsert.AppendLine("           ,Ds_Relatorio")
        _sqlInsert.AppendLine("           ,Ic_UtilizadoSistema01")
        _sqlInsert.AppendLine("           ,Ic_UtilizadoSistema05)")
        _sqlInsert.AppendLine("VALUES")
        _sqlInsert.AppendLine("           (@Cd_PessoaUsuaria")
        _sqlInsert.AppendLine("           ,@Cd_Relatorio")
        _sqlInsert.AppendLine("           ,@Ds_LocalRelatorio")
        _sqlInsert.AppendLine("           ,@Ds_Relatorio")
        _sqlInsert.AppendLine("           ,@Ic_UtilizadoSistema01")
        _sqlInsert.AppendLine("           ,@Ic_UtilizadoSistema05)")

        Return _sqlInsert.ToString()

    End Function

    ''' <summary>
    ''' Changes only the three non-key columns. A row is found by exact equality on all three key
    ''' columns, so changing a key value takes a delete and an insert rather than this update.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sqlUpdate As New StringBuilder

        _sqlUpdate.AppendLine("Update LocalRelatorioMostrado")
        _sqlUpdate.AppendLine("SET    Ds_Relatorio = @Ds_Relatorio")
        _sqlUpdate.AppendLine("      ,Ic_UtilizadoSistema01 = @Ic_UtilizadoSistema01")
        _sqlUpdate.AppendLine("      ,Ic_UtilizadoSistema05 = @Ic_UtilizadoSistema05")
        _sqlUpdate.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sqlUpdate.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        _sqlUpdate.AppendLine("       And Ds_LocalRelatorio = @Ds_LocalRelatorio")

        Return _sqlUpdate.ToString()

    End Function

    ''' <summary>
    ''' Removes the row matching all three key parameters exactly. Ds_LocalRelatorio is compared
    ''' with = and not Upper/Like, so case handling depends on the column's collation.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sqlDelete As New System.Text.StringBuilder

        _sqlDelete.AppendLine("DELETE ")
        _sqlDelete.AppendLine("FROM   LocalRelatorioMostrado")
        _sqlDelete.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _sqlDelete.AppendLine("       And Cd_Relatorio = @Cd_Relatorio")
        _sqlDelete.AppendLine("       And Ds_LocalRelatorio = @Ds_LocalRelatorio")

        Return _sqlDelete.ToString()

    End Function

End Class
