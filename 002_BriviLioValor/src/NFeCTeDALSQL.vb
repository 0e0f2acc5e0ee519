' Builds SQL Server command text for the NFeCTe table as plain strings, each call starting from a
' new StringBuilder with no shared state. The four SELECT builders write a column list and then
' one condition per nonzero or nonblank argument, in a fixed order, using a local flag to choose
' between WHERE and And. The arguments only decide which placeholders appear; the values are bound
' elsewhere, and every placeholder in the returned text needs a parameter of that exact name. The
' SELECT text names parameters without underscores (@CdPessoaEmitente), while the INSERT, UPDATE
' and DELETE text uses underscores (@Cd_PessoaEmitente).
Imports System.Text

Friend Class NFeCTeDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder()

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Numeric arguments of 0 and a blank key leave their conditions out. With nothing set,
    ''' every row of NFeCTe comes back. Only this method filters by Vl_NFe.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaEmitente As Integer = 0, Optional CdPessoaUsuaria As Integer = 0,
                                               Optional CdTipoCTe As Integer = 0, Optional DsChaveNFe As String = "",
                                               Optional NoCTe As Integer = 0, Optional VlNFe As Decimal = 0) As String
        Dim sql As New StringBuilder()
        ' Picks WHERE for the first condition and And for later ones. Each block must set it
        ' when it writes WHERE.
        Dim indFiltro As Boolean

        ' BINARY_CHECKSUM(*) is computed by the server over every column of the row, so
        ' No_CheckSum changes when a stored value changes. Different rows or values can still
        ' share the same checksum, so equal checksums do not prove equal rows.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       NFeCTe.Cd_PessoaEmitente,")
        sql.AppendLine("       NFeCTe.Cd_PessoaUsuaria,")
        sql.AppendLine("       NFeCTe.Cd_TipoCTe,")
        sql.AppendLine("       NFeCTe.Ds_ChaveNFe,")
        sql.AppendLine("       NFeCTe.Ic_Sincronizado,")
        sql.AppendLine("       NFeCTe.No_CTe,")
        sql.AppendLine("       NFeCTe.Vl_NFe,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NFeCTe")

        ' The blocks run in a fixed order and join conditions with And only. For example, with
        ' CdTipoCTe=5, NoCTe=12 and the rest left at default, the text ends with WHERE, then
        ' NFeCTe.Cd_TipoCTe=@CdTipoCTe, then And, then NFeCTe.No_CTe=@NoCTe. Negative values also
        ' filter, since only exactly 0 is skipped.
        If CdPessoaEmitente <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The placeholder has no underscore, unlike the INSERT, UPDATE and DELETE text, so the
            ' same parameter collection cannot serve both kinds of statement.
            sql.AppendLine("NFeCTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_TipoCTe=@CdTipoCTe")
        End If
        ' DsChaveNFe must not be Nothing, since Trim is called on it. A value of spaces alone
        ' counts as blank.
        If DsChaveNFe.Trim <> "" Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            ' The parameter is a LIKE pattern used as given. Any % or _ wildcard and any
            ' upper-casing come from the caller. Upper is applied to the column only, so under
            ' a case-sensitive collation a pattern with lower-case letters finds nothing.
            sql.AppendLine("Upper(NFeCTe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.No_CTe=@NoCTe")
        End If
        ' Exact decimal equality. Since 0 means no filter, invoices with a zero value cannot
        ' be singled out.
        If VlNFe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Vl_NFe=@VlNFe")
        End If

        ' The statement has no ORDER BY, so the order of the returned rows is not fixed. Each
        ' placeholder that was written, such as @VlNFe when VlNFe is nonzero, must be bound before
        ' the command runs.
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Same as _consultarSQLSelect without the Vl_NFe filter. The ByRef arguments are only
    ''' read. The key is matched with LIKE, so one call can return several rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As String
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       NFeCTe.Cd_PessoaEmitente,")
        sql.AppendLine("       NFeCTe.Cd_PessoaUsuaria,")
        sql.AppendLine("       NFeCTe.Cd_TipoCTe,")
        sql.AppendLine("       NFeCTe.Ds_ChaveNFe,")
        sql.AppendLine("       NFeCTe.Ic_Sincronizado,")
        sql.AppendLine("       NFeCTe.No_CTe,")
        sql.AppendLine("       NFeCTe.Vl_NFe,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NFeCTe")

        ' With all five arguments at 0 or blank, no WHERE is written and every row of the table
        ' comes back, as in the general query.
        If CdPessoaEmitente <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NFeCTe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.No_CTe=@NoCTe")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Existence check with the same filters and columns as the lookup, minus the checksum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String, ByRef NoCTe As Integer) As String
        ' The statement is a plain SELECT with no TOP, COUNT or EXISTS, so every matching row is
        ' read in full. Existence has to be judged by whether any row comes back.
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        sql.AppendLine("SELECT ")
        sql.AppendLine("       NFeCTe.Cd_PessoaEmitente,")
        sql.AppendLine("       NFeCTe.Cd_PessoaUsuaria,")
        sql.AppendLine("       NFeCTe.Cd_TipoCTe,")
        sql.AppendLine("       NFeCTe.Ds_ChaveNFe,")
        sql.AppendLine("       NFeCTe.Ic_Sincronizado,")
        sql.AppendLine("       NFeCTe.No_CTe,")
        ' Vl_NFe is the last column here and so has no trailing comma. A column added after it
        ' must also add the comma to this line, or the SQL will not parse.
        sql.AppendLine("       NFeCTe.Vl_NFe")
        sql.AppendLine("FROM   NFeCTe")

        If CdPessoaEmitente <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NFeCTe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.No_CTe=@NoCTe")
        End If

        Return sql.ToString
    End Function
    ''' <summary>
    ''' The checksum covers NFeCTe columns alone. When several rows match, one checksum per row
    ''' comes back.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaEmitente As Integer, ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdTipoCTe As Integer, ByRef DsChaveNFe As String,
                                                     ByRef NoCTe As Integer) As String
        Dim sql As New StringBuilder()
        Dim indFiltro As Boolean

        ' Only the checksum is selected, with no key columns and no ORDER BY. When the filters
        ' match more than one row, the results cannot be tied back to specific rows. To compare
        ' with a checksum from the lookup, the caller must use filters narrow enough to match one
        ' row.
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   NFeCTe")

        If CdPessoaEmitente <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(NFeCTe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoCTe <> 0 Then
            If Not indFiltro Then
                sql.AppendLine("WHERE    ")
                indFiltro = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("NFeCTe.No_CTe=@NoCTe")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' All seven stored columns are written, and No_CheckSum is not among them because it is
    ''' computed on read. Every one of the seven underscore-named parameters must be bound. There is
    ''' no optional column, so a missing parameter makes the command fail rather than default.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder()

        sql.AppendLine("INSERT INTO NFeCTe")
        sql.AppendLine("           (Cd_PessoaEmitente")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Cd_TipoCTe")
        sql.AppendLine("           ,Ds_ChaveNFe")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_CTe")
        sql.AppendLine("           ,Vl_NFe)")
        sql.AppendLine("VALUES")
        ' The placeholders follow the column list position by position. Reordering one list
        ' without the other would store values in the wrong columns.
        sql.AppendLine("           (@Cd_PessoaEmitente")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Cd_TipoCTe")
        sql.AppendLine("           ,@Ds_ChaveNFe")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_CTe")
        sql.AppendLine("           ,@Vl_NFe)")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Only Ic_Sincronizado and Vl_NFe change. The five key columns, Ds_ChaveNFe included, are
    ''' matched exactly rather than with LIKE, so the caller passes the full key, not a pattern.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder()

        ' This uses the same seven underscore-named parameters as the insert: the two SET values
        ' plus the five key columns. Calling it for a key that matches no row changes nothing and
        ' raises no error from the statement itself.
        sql.AppendLine("Update NFeCTe")
        sql.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Vl_NFe = @Vl_NFe")
        sql.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        sql.AppendLine("       And Ds_ChaveNFe = @Ds_ChaveNFe")
        sql.AppendLine("       And No_CTe = @No_CTe")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Exact match on all five key columns. A blank or partial key deletes nothing unless a row
    ''' stores that exact value.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder()

        ' The five parameters are a subset of the insert's names, so the same underscore naming
        ' applies. Ic_Sincronizado and Vl_NFe play no part in which row is removed.
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   NFeCTe")
        sql.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        sql.AppendLine("       And Ds_ChaveNFe = @Ds_ChaveNFe")
        sql.AppendLine("       And No_CTe = @No_CTe")

        Return sql.ToString
    End Function

End Class
