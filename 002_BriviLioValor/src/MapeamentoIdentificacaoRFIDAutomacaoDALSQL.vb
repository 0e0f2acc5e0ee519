' Builds SQL Server command text, as plain strings, for reading and writing the
' MapeamentoIdentificacaoRFIDAutomacao table, which ties a pump automation code, a user code and a
' card identifier to a record position. Every function is Shared and only returns text; callers
' execute it and bind each @ parameter under the exact name emitted, which is written without
' underscores in the filtered selects and position queries and with underscores in the insert,
' update and delete. The four filtered select builders share one pattern: a zero code or blank
' card identifier drops that filter, and a flag decides whether each kept filter opens with WHERE
' or joins with And. Positions of zero or above count as registered, while -1 and NULL both count
' as cleared.
Imports System.Text
Imports BriviLio.Valor.Comum.ComumComandoSQL

''' <summary>
''' Classes da camada de acesso a dados da tabela MapeamentoIdentificacaoRFIDAutomacao
''' </summary>
Friend Class MapeamentoIdentificacaoRFIDAutomacaoDALSQL

    ''' <summary>
    ''' Comando SQL para o select da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL = New StringBuilder

        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Each argument left at its default adds no filter, so calling with no arguments returns the
    ''' query for every row of the table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdAutomacaoBomba As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DsIdentificadorCartao As String = "") As String
        Dim strSQL = New StringBuilder


        ' AppendLine ends every fragment with a line break, which is what separates the keywords,
        ' columns and conditions in the final text.
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.No_PosicaoRegistro,")
        ' BINARY_CHECKSUM(*) hashes all columns of the row, so a caller can compare this value
        ' later to see whether the row changed since it was read.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   MapeamentoIdentificacaoRFIDAutomacao")

        ' Starts False, so the first filter kept writes WHERE and any later one writes And; the
        ' three blocks below must keep this check-then-set order.
        Dim mudarLinha As Boolean
        ' Zero is treated as "no filter", so a row with code 0 can't be selected by this argument
        ' alone.
        If CdAutomacaoBomba <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Blank and whitespace-only values are skipped; a Nothing value is not handled and makes
        ' Trim throw a NullReferenceException.
        If DsIdentificadorCartao.Trim <> "" Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            ' Only the column side is upper-cased; the bound value is passed as given, and without
            ' % or _ wildcards Like matches the whole value.
            strSQL.AppendLine("Upper(MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        ' Example: CdAutomacaoBomba=5, CdPessoaUsuaria=0, DsIdentificadorCartao="AB" gives WHERE
        ' then the Cd_AutomacaoBomba filter, then And then the Like filter; the user filter is
        ' left out.
        Return strSQL.ToString()
    End Function
    ''' <summary>
    '''  Comando SQL para o select da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As String
        ' Gives the same text as _consultarSQLSelect for the same values; the ByRef arguments are
        ' only read here, never assigned.
        Dim strSQL = New StringBuilder


        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.No_PosicaoRegistro,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   MapeamentoIdentificacaoRFIDAutomacao")

        Dim mudarLinha As Boolean
        If CdAutomacaoBomba <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return strSQL.ToString()
    End Function


    ''' <summary>
    ''' Verifica se existe a MapeamentoIdentificacaoRFIDAutomacao na tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As String
        ' Same filters as the other selects, but without the checksum column, so a caller only
        ' needs to know whether matching rows come back.
        Dim strSQL = New StringBuilder


        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao,")
        ' Last column in the list, so it has no trailing comma.
        strSQL.AppendLine("       MapeamentoIdentificacaoRFIDAutomacao.No_PosicaoRegistro")
        strSQL.AppendLine("FROM   MapeamentoIdentificacaoRFIDAutomacao")

        Dim mudarLinha As Boolean
        If CdAutomacaoBomba <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return strSQL.ToString()
    End Function
    ''' <summary>
    ''' Comando SQL para o CheckSum da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsIdentificadorCartao As String) As String
        ' Returns only the checksum of each matching row, for comparison with the No_CheckSum read
        ' earlier through _consultarSQLSelect or _obterSQLSelect.
        Dim strSQL = New StringBuilder


        strSQL.AppendLine("SELECT ")
        ' No other columns are selected, so the result holds one checksum per matching row.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   MapeamentoIdentificacaoRFIDAutomacao")

        Dim mudarLinha As Boolean
        If CdAutomacaoBomba <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("MapeamentoIdentificacaoRFIDAutomacao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsIdentificadorCartao.Trim <> "" Then
            If Not mudarLinha Then
                strSQL.AppendLine("WHERE    ")
                mudarLinha = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Upper(MapeamentoIdentificacaoRFIDAutomacao.Ds_IdentificadorCartao) Like @DsIdentificadorCartao")
        End If

        Return strSQL.ToString()
    End Function
    ''' <summary>
    ''' Comando SQL para o insert da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        ' Writes all four columns; @No_PosicaoRegistro must be bound even when the caller wants
        ' NULL.
        Dim strSQL = New StringBuilder

        strSQL.AppendLine("INSERT INTO MapeamentoIdentificacaoRFIDAutomacao")
        strSQL.AppendLine("           (Cd_AutomacaoBomba")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Ds_IdentificadorCartao")
        strSQL.AppendLine("           ,No_PosicaoRegistro)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_AutomacaoBomba")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Ds_IdentificadorCartao")
        strSQL.AppendLine("           ,@No_PosicaoRegistro)")

        Return strSQL.ToString()
    End Function
    ''' <summary>
    ''' Comando SQL para o update da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL = New StringBuilder

        ' Only the position changes; the three key columns pick the row and are compared exactly,
        ' without Upper or Like.
        strSQL.AppendLine("Update MapeamentoIdentificacaoRFIDAutomacao")
        strSQL.AppendLine("SET    No_PosicaoRegistro = @No_PosicaoRegistro")
        strSQL.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")

        Return strSQL.ToString()
    End Function
    ''' <summary>
    ''' Comando SQL para o delete da tabela MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL = New StringBuilder

        ' Removes rows matching all three keys exactly; if no row matches, nothing is deleted.
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   MapeamentoIdentificacaoRFIDAutomacao")
        strSQL.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        strSQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And Ds_IdentificadorCartao = @Ds_IdentificadorCartao")

        Return strSQL.ToString()
    End Function


    ''' <summary>
    ''' Counts rows for one user, pump and card whose position is registered; a result above zero
    ''' means the identification is stored.
    ''' </summary>
    Friend Shared Function _verificarSeIdentificacaoEstaSalvaNaAutomacaoSQL() As String
        Dim strSQL = New StringBuilder

        strSQL.AppendLine("Select  Count(*)")
        strSQL.AppendLine("From   MapeamentoIdentificacaoRFIDAutomacao")
        strSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Cd_AutomacaoBomba = @CdAutomacaoBomba")
        strSQL.AppendLine("       And Ds_IdentificadorCartao = @DsIdentificadorCartao")
        ' IsNull maps NULL to -1, so NULL and negative positions both fail the test; for example
        ' NULL becomes -1 and is not counted, while 3 is counted.
        strSQL.AppendLine("       And IsNull(No_PosicaoRegistro,-1) >= 0")
        strSQL.AppendLine("")

        Return strSQL.ToString()
    End Function


    ''' <summary>
    ''' Has no WHERE clause, so every row in the table is changed in one statement.
    ''' </summary>
    Friend Shared Function _limparTodasNoPosicaoRegistroNoMapeamentoSQL() As String
        Dim strSQL = New StringBuilder

        strSQL.AppendLine("UpDate MapeamentoIdentificacaoRFIDAutomacao")
        ' -1 fails the >= 0 test in _verificarSeIdentificacaoEstaSalvaNaAutomacaoSQL, so
        ' afterwards no row counts as registered.
        strSQL.AppendLine("Set    No_PosicaoRegistro = -1")
        strSQL.AppendLine("")

        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Clears the position of one row chosen by user, pump and card, using the same parameter names
    ''' as the count query.
    ''' </summary>
    Friend Shared Function _limparNoPosicaoRegistroNoMapeamentoSQL() As String
        Dim strSQL = New StringBuilder

        strSQL.AppendLine("UpDate MapeamentoIdentificacaoRFIDAutomacao")
        ' Sets NULL rather than -1; both read as not registered in the count query, but they still
        ' differ in the stored data.
        strSQL.AppendLine("Set    No_PosicaoRegistro = NULL")
        strSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        strSQL.AppendLine("       And Cd_AutomacaoBomba = @CdAutomacaoBomba")
        strSQL.AppendLine("       And Ds_IdentificadorCartao = @DsIdentificadorCartao")
        strSQL.AppendLine("")

        Return strSQL.ToString()
    End Function
End Class
