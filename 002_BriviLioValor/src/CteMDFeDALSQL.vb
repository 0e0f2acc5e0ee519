' Builds SQL Server command text as plain strings for a CteMDFe table that links a Cte record,
' keyed by emitter, user, type and CTe number, to an MDFe number. The select builders share one
' filtering scheme: each nonzero key argument adds one equality predicate naming a parameter, and
' the caller must bind values under those names before running the text. Three selects join Cte on
' the four shared key columns and add a BINARY_CHECKSUM of the joined row, while the existence
' select reads CteMDFe alone. Insert, update and delete take no arguments and always name all five
' key parameters, spelled with underscores, unlike the select parameters.
Imports System.Text.StringBuilder

''' <summary>
''' Holds only shared functions that return strings; nothing here opens a connection, runs a command
''' or keeps state between calls.
''' </summary>
Friend Class CteMDFeDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sb As New System.Text.StringBuilder
        _consultarSQLSelectIdentificador = sb.ToString()
    End Function
    ''' <summary>
    ''' Every argument defaults to 0, and 0 means no filter on that column, so a call with no
    ''' arguments yields every joined row. Because 0 is the "absent" marker, a key whose stored
    ''' value is 0 cannot be filtered through this method. For equal argument values the text is
    ''' identical to that of _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaEmitente As Integer = 0,
                             Optional ByVal CdPessoaUsuaria As Integer = 0,
                             Optional ByVal CdTipoCTe As Integer = 0,
                             Optional ByVal NoCTe As Integer = 0,
                             Optional ByVal NoMDFe As Integer = 0
                    ) As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       CteMDFe.Cd_PessoaEmitente,")
        sb.AppendLine("       CteMDFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       CteMDFe.Cd_TipoCTe,")
        sb.AppendLine("       CteMDFe.Ic_Sincronizado,")
        sb.AppendLine("       CteMDFe.No_CTe,")
        sb.AppendLine("       CteMDFe.No_MDFe,")
        sb.AppendLine("       Cte.Hr_Emissao,")
        sb.AppendLine("       Cte.Vl_Frete,")
        sb.AppendLine("       Cte.Vl_TotalCarga,")
        sb.AppendLine("       Cte.Ds_ChaveCTe,")
        ' BINARY_CHECKSUM(*) here covers every column of both joined tables in the row, so a
        ' change to any of them in either table usually changes No_CheckSum; distinct rows can
        ' still share a value.
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   CteMDFe")
        ' An inner join drops any CteMDFe row that has no Cte row matching on all four shared key
        ' columns, so such links never appear in this result.
        sb.AppendLine("       INNER JOIN Cte On Cte.Cd_PessoaEmitente = CteMDFe.Cd_PessoaEmitente")
        sb.AppendLine("                     And Cte.Cd_PessoaUsuaria = CteMDFe.Cd_PessoaUsuaria")
        sb.AppendLine("                     And Cte.Cd_TipoCTe = CteMDFe.Cd_TipoCTe")
        sb.AppendLine("                     And Cte.No_CTe = CteMDFe.No_CTe")
        ' Primeiro records whether WHERE has been written. Example: CdPessoaEmitente=0,
        ' CdTipoCTe=5, NoMDFe=7 gives the lines "WHERE", "CteMDFe.Cd_TipoCTe=@CdTipoCTe", "And",
        ' "CteMDFe.No_MDFe=@NoMDFe". AppendLine puts each on its own line, which SQL reads as
        ' whitespace.
        Dim Primeiro = False
        If Not (CdPessoaEmitente = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            ' The argument value is never put into the text; the caller must add a parameter named
            ' @CdPessoaEmitente, without an underscore, carrying the same value.
            sb.AppendLine("CteMDFe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If Not (CdPessoaUsuaria = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not (CdTipoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If Not (NoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_CTe=@NoCTe")
        End If
        If Not (NoMDFe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_MDFe=@NoMDFe")
        End If
        ' If every argument was 0, Primeiro is still False, no WHERE was written and the query is
        ' unfiltered.
        _consultarSQLSelect = sb.ToString()
    End Function

    ''' <summary>
    ''' The arguments are ByRef but are only tested against 0 and never assigned, so the caller's
    ''' variables keep their values. As in _consultarSQLSelect, the values reach the database only
    ''' through the parameters the caller binds.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaEmitente As Integer,
                                           ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdTipoCTe As Integer,
                                           ByRef NoCTe As Integer,
                                           ByRef NoMDFe As Integer
                                          ) As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       CteMDFe.Cd_PessoaEmitente,")
        sb.AppendLine("       CteMDFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       CteMDFe.Cd_TipoCTe,")
        sb.AppendLine("       CteMDFe.Ic_Sincronizado,")
        sb.AppendLine("       CteMDFe.No_CTe,")
        sb.AppendLine("       CteMDFe.No_MDFe,")
        sb.AppendLine("       Cte.Hr_Emissao,")
        sb.AppendLine("       Cte.Vl_Frete,")
        sb.AppendLine("       Cte.Vl_TotalCarga,")
        sb.AppendLine("       Cte.Ds_ChaveCTe,")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   CteMDFe")
        sb.AppendLine("       INNER JOIN Cte On Cte.Cd_PessoaEmitente = CteMDFe.Cd_PessoaEmitente")
        sb.AppendLine("                     And Cte.Cd_PessoaUsuaria = CteMDFe.Cd_PessoaUsuaria")
        sb.AppendLine("                     And Cte.Cd_TipoCTe = CteMDFe.Cd_TipoCTe")
        sb.AppendLine("                     And Cte.No_CTe = CteMDFe.No_CTe")
        Dim Primeiro = False
        ' Predicates are always written in the fixed order emitter, user, type, CTe, MDFe,
        ' whichever subset of arguments is nonzero.
        If Not (CdPessoaEmitente = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If Not (CdPessoaUsuaria = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not (CdTipoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If Not (NoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_CTe=@NoCTe")
        End If
        If Not (NoMDFe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_MDFe=@NoMDFe")
        End If
        _obterSQLSelect = sb.ToString()
    End Function

    ''' <summary>
    ''' Reads CteMDFe without the Cte join and without a checksum, so it also returns link rows that
    ''' have no matching Cte. A caller can count the rows returned to tell whether a matching link
    ''' exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaEmitente As Integer,
                                            ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdTipoCTe As Integer,
                                            ByRef NoCTe As Integer,
                                            ByRef NoMDFe As Integer
                                          ) As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       CteMDFe.Cd_PessoaEmitente,")
        sb.AppendLine("       CteMDFe.Cd_PessoaUsuaria,")
        sb.AppendLine("       CteMDFe.Cd_TipoCTe,")
        sb.AppendLine("       CteMDFe.Ic_Sincronizado,")
        sb.AppendLine("       CteMDFe.No_CTe,")
        ' This is the last column before FROM, so it has no trailing comma; a column added after
        ' it must add one here.
        sb.AppendLine("       CteMDFe.No_MDFe")
        sb.AppendLine("FROM   CteMDFe")
        Dim Primeiro = False
        ' Uses the same zero-means-absent filter and the same parameter names as the joined
        ' selects, so one set of bound parameters serves both texts.
        If Not (CdPessoaEmitente = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If Not (CdPessoaUsuaria = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not (CdTipoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If Not (NoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_CTe=@NoCTe")
        End If
        If Not (NoMDFe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_MDFe=@NoMDFe")
        End If
        _existeSQLSelect = sb.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum, but over the same join and filters as _obterSQLSelect. Since *
    ''' expands to the same joined column set, each value matches the No_CheckSum that
    ''' _obterSQLSelect gives for the same row. With several matching rows it returns one checksum
    ''' per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaEmitente As Integer,
                                                     ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdTipoCTe As Integer,
                                                     ByRef NoCTe As Integer,
                                                     ByRef NoMDFe As Integer
                                                    ) As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("SELECT ")
        sb.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sb.AppendLine("FROM   CteMDFe")
        sb.AppendLine("       INNER JOIN Cte On Cte.Cd_PessoaEmitente = CteMDFe.Cd_PessoaEmitente")
        sb.AppendLine("                     And Cte.Cd_PessoaUsuaria = CteMDFe.Cd_PessoaUsuaria")
        sb.AppendLine("                     And Cte.Cd_TipoCTe = CteMDFe.Cd_TipoCTe")
        sb.AppendLine("                     And Cte.No_CTe = CteMDFe.No_CTe")
        Dim Primeiro = False
        If Not (CdPessoaEmitente = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaEmitente=@CdPessoaEmitente")
        End If
        If Not (CdPessoaUsuaria = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If Not (CdTipoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.Cd_TipoCTe=@CdTipoCTe")
        End If
        If Not (NoCTe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_CTe=@NoCTe")
        End If
        If Not (NoMDFe = 0) Then
            If Not Primeiro Then
                sb.AppendLine("WHERE    ")
                Primeiro = True
            Else
                sb.AppendLine("         And ")
            End If
            sb.AppendLine("CteMDFe.No_MDFe=@NoMDFe")
        End If
        _obterNoCheckSumSQLSelect = sb.ToString()
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("INSERT INTO CteMDFe")
        sb.AppendLine("           (Cd_PessoaEmitente")
        sb.AppendLine("           ,Cd_PessoaUsuaria")
        sb.AppendLine("           ,Cd_TipoCTe")
        sb.AppendLine("           ,Ic_Sincronizado")
        sb.AppendLine("           ,No_CTe")
        sb.AppendLine("           ,No_MDFe)")
        sb.AppendLine("VALUES")
        sb.AppendLine("           (@Cd_PessoaEmitente")
        sb.AppendLine("           ,@Cd_PessoaUsuaria")
        sb.AppendLine("           ,@Cd_TipoCTe")
        sb.AppendLine("           ,@Ic_Sincronizado")
        sb.AppendLine("           ,@No_CTe")
        sb.AppendLine("           ,@No_MDFe)")
        _consultarSQLInsert = sb.ToString()
    End Function

    ''' <summary>
    ''' Only Ic_Sincronizado changes; the row is found by all five key columns, so every one of
    ''' those parameters must be bound. If no row matches, the command affects zero rows without
    ''' error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Update CteMDFe")
        sb.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sb.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        sb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        sb.AppendLine("       And No_CTe = @No_CTe")
        sb.AppendLine("       And No_MDFe = @No_MDFe")
        _consultarSQLUpdate = sb.ToString()
    End Function


    ''' <summary>
    ''' Deletes by the same five key columns as the update and touches only CteMDFe; the related Cte
    ''' row stays in place.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("DELETE ")
        sb.AppendLine("FROM   CteMDFe")
        sb.AppendLine("WHERE  Cd_PessoaEmitente = @Cd_PessoaEmitente")
        sb.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sb.AppendLine("       And Cd_TipoCTe = @Cd_TipoCTe")
        sb.AppendLine("       And No_CTe = @No_CTe")
        sb.AppendLine("       And No_MDFe = @No_MDFe")
        _consultarSQLDelete = sb.ToString()
    End Function

End Class
