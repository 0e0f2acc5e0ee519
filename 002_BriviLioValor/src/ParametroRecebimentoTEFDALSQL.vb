' Builds the SQL text for reading, writing and checking ParametroRecebimentoTEF rows, plus one
' lookup on ParametroTerminalTEF. No method runs a query or binds a value, so the caller executes
' each string and supplies its parameters. The four SELECT builders share one pattern: a fixed
' column list, then a WHERE clause built from whichever filter arguments are non-zero or
' non-blank, joined by And in argument order. Filter placeholders carry no underscore
' (@CdPessoaUsuaria), while insert, update and delete placeholders do (@Cd_PessoaUsuaria), so a
' caller must bind the names used by the exact text it received.
Imports System.Data.Common
Imports System.Text
Imports BriviLio.Valor.DB

Friend Class ParametroRecebimentoTEFDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        Return __SQL.ToString()
    End Function

    ''' <summary>
    ''' Every argument is optional and its default turns its filter off, so a call with none returns
    ''' the whole table. Zero switches off the numeric filters, which means rows whose receipt type
    ''' is 0 cannot be singled out this way. A name that is blank after trimming switches off its
    ''' name filter, and a name passed as Nothing would fail on Trim.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                            Optional ByVal CdTipoRecebimento As Byte = 0, _
                                            Optional ByVal NmAdquirente As String = "", _
                                            Optional ByVal NmBandeira As String = "") As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_TipoRecebimento,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Ic_Sincronizado,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Adquirente,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Bandeira,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.No_BDFezAtualizacao,")
        ' BINARY_CHECKSUM(*) folds every column of the row into one integer, the same per-row
        ' value that _obterNoCheckSumSQLSelect yields for the same filters, so the two results can
        ' be compared to notice a changed row.
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroRecebimentoTEF")


        ' The flag starts False, so whichever filter is added first writes WHERE and every later
        ' one writes And. For example, CdPessoaUsuaria 5 with NmAdquirente blank and NmBandeira
        ' "X" gives WHERE, the person condition, And, then the Nm_Bandeira condition.
        Dim __ExisteWHERE As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroRecebimentoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        If CdTipoRecebimento <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroRecebimentoTEF.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If NmAdquirente.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            ' The column is upper-cased before LIKE, and any wildcards come only from the value
            ' bound to @NmAdquirente, so without wildcards the test is an exact match against the
            ' upper-cased name.
            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Adquirente) Like @NmAdquirente")
        End If

        If NmBandeira.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Bandeira) Like @NmBandeira")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, minus the receipt-type filter. The ByRef
    ''' arguments are only read, so the caller's variables keep their values.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NmAdquirente As String, _
                                            ByRef NmBandeira As String) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_TipoRecebimento,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Ic_Sincronizado,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Adquirente,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Bandeira,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.No_BDFezAtualizacao,")
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroRecebimentoTEF")


        Dim __ExisteWHERE As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroRecebimentoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmAdquirente.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Adquirente) Like @NmAdquirente")
        End If

        If NmBandeira.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Bandeira) Like @NmBandeira")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect, but the column list stops at No_BDFezAtualizacao
    ''' with no checksum column, so code reading this result cannot ask for No_CheckSum.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NmAdquirente As String, _
                                            ByRef NmBandeira As String) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_PessoaUsuaria,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Cd_TipoRecebimento,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Ic_Sincronizado,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Adquirente,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.Nm_Bandeira,")
        __SQL.AppendLine("       ParametroRecebimentoTEF.No_BDFezAtualizacao")
        __SQL.AppendLine("FROM   ParametroRecebimentoTEF")


        Dim __ExisteWHERE As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroRecebimentoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmAdquirente.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Adquirente) Like @NmAdquirente")
        End If

        If NmBandeira.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Bandeira) Like @NmBandeira")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Selects only the checksum, one value per matching row, so with all filters off it returns
    ''' one value for each row of the table rather than a single total.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, _
                                            ByRef NmAdquirente As String, _
                                            ByRef NmBandeira As String) As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("SELECT ")
        __SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        __SQL.AppendLine("FROM   ParametroRecebimentoTEF")


        Dim __ExisteWHERE As Boolean
        If CdPessoaUsuaria <> 0 Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("ParametroRecebimentoTEF.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmAdquirente.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Adquirente) Like @NmAdquirente")
        End If

        If NmBandeira.Trim() <> "" Then
            If Not __ExisteWHERE Then

                __SQL.AppendLine("WHERE    ")
                __ExisteWHERE = True
            Else
                __SQL.AppendLine("         And ")
            End If

            __SQL.AppendLine("Upper(ParametroRecebimentoTEF.Nm_Bandeira) Like @NmBandeira")
        End If

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Every column is listed explicitly, so the caller must bind all six placeholders, including
    ''' Cd_TipoRecebimento and the synchronisation flag.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("INSERT INTO ParametroRecebimentoTEF")
        __SQL.AppendLine("           (Cd_PessoaUsuaria")
        __SQL.AppendLine("           ,Cd_TipoRecebimento")
        __SQL.AppendLine("           ,Ic_Sincronizado")
        __SQL.AppendLine("           ,Nm_Adquirente")
        __SQL.AppendLine("           ,Nm_Bandeira")
        __SQL.AppendLine("           ,No_BDFezAtualizacao)")
        __SQL.AppendLine("VALUES")
        __SQL.AppendLine("           (@Cd_PessoaUsuaria")
        __SQL.AppendLine("           ,@Cd_TipoRecebimento")
        __SQL.AppendLine("           ,@Ic_Sincronizado")
        __SQL.AppendLine("           ,@Nm_Adquirente")
        __SQL.AppendLine("           ,@Nm_Bandeira")
        __SQL.AppendLine("           ,@No_BDFezAtualizacao)")

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' The three columns in the WHERE clause select the row and cannot be changed with this text.
    ''' They are compared with plain equality, unlike the upper-cased LIKE filters of the SELECT
    ''' builders.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("Update ParametroRecebimentoTEF")
        __SQL.AppendLine("SET    Cd_TipoRecebimento = @Cd_TipoRecebimento")
        __SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        __SQL.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        __SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        __SQL.AppendLine("       And Nm_Adquirente = @Nm_Adquirente")
        __SQL.AppendLine("       And Nm_Bandeira = @Nm_Bandeira")

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Deletes by the same three-column key as the update, so all three must be bound. A person
    ''' with several acquirer and brand pairs loses only the matching row.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("DELETE ")
        __SQL.AppendLine("FROM   ParametroRecebimentoTEF")
        __SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        __SQL.AppendLine("       And Nm_Adquirente = @Nm_Adquirente")
        __SQL.AppendLine("       And Nm_Bandeira = @Nm_Bandeira")

        Return __SQL.ToString()

    End Function

    ''' <summary>
    ''' Reads the pre-fuelling permission from ParametroTerminalTEF, not from the table the rest of
    ''' this class handles. IsNull turns a stored null into 0, while a person with no terminal row
    ''' yields no row at all.
    ''' </summary>
    Friend Shared Function _verificarSeExistePreAbastecimento() As String

        Dim __SQL As StringBuilder = New StringBuilder()

        __SQL.AppendLine("Select IsNUll(Ic_PermitidoPreAbastecimento,0) As Ic_PermitidoPreAbastecimento")
        __SQL.AppendLine("FROM   ParametroTerminalTEF")
        __SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return __SQL.ToString()

    End Function

End Class
