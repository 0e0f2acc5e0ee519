Class ComputadorDALSQL

#Region "SELECT"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString

    End Function
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal NmComputador As String = "",
                                               Optional ByVal DsSerie As String = "",
                                               Optional ByVal NoTipoImpresso As Integer = 0,
                                               Optional ByVal NoModeloImpressora As Integer = 0) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Computador.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Computador.Ds_Certificado,")
        SQL.AppendLine("       Computador.Nm_Computador,")
        SQL.AppendLine("       Computador.Ds_Serie,")
        SQL.AppendLine("       Computador.Ic_Sincronizado,")
        SQL.AppendLine("       Computador.Dt_MaximaEnvioNfeOffLine,")
        SQL.AppendLine("       Computador.No_VersaoTLS,")
        SQL.AppendLine("       Computador.Qt_MinutoNfeOffLine,")
        SQL.AppendLine("       Computador.Ds_PortaSerial,")
        SQL.AppendLine("       Computador.Ds_CaminhoBaseGunnebo,")
        SQL.AppendLine("       Computador.Ds_IPServidorGunnebo,")
        SQL.AppendLine("       Computador.No_PDVGunnebo,")
        SQL.AppendLine("       Computador.Qt_SegundosEntrarOffLine,")
        SQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        SQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        SQL.AppendLine("       ParametroImpressora.No_TipoImpresso,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, printer columns included, so a
        ' change in either table normally yields a different No_CheckSum for that computer.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Computador")
        ' A LEFT JOIN keeps computers that have no printer parameters, returning NULL in the three
        ' ParametroImpressora columns. If a computer has more than one matching
        ' ParametroImpressora row, the computer appears once per match.
        SQL.AppendLine("      LEFT JOIN ParametroImpressora On ParametroImpressora.Cd_PessoaUsuaria = Computador.Cd_PessoaUsuaria")
        SQL.AppendLine("	                                 And ParametroImpressora.Nm_Computador = Computador.Nm_Computador")
        SQL.AppendLine("	                                 And ParametroImpressora.Ds_Serie = Computador.Ds_Serie")

        ' Primeira starts False, so the first condition written opens the WHERE and each later one
        ' is joined with And.
        Dim Primeira As Boolean

        ' Worked case: CdPessoaUsuaria = 5, NmComputador = "" and DsSerie = "ABC" give WHERE
        ' Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria And Upper(Computador.Ds_Serie) Like
        ' @DsSerie. The name filter is skipped because its trimmed value is empty.
        If CdPessoaUsuaria <> 0 Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The column is upper-cased before the comparison, so the bound value must also be upper
        ' case to match. Any Like wildcards have to come from the bound value, since none are
        ' added here.
        If NmComputador.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Nm_Computador) Like @NmComputador")
        End If

        If DsSerie.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Ds_Serie) Like @DsSerie")
        End If

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, with the same columns, join and filter rules.
    ''' It takes the three key parts as required arguments. The ByRef arguments are only read, never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Computador.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Computador.Ds_Certificado,")
        SQL.AppendLine("       Computador.Nm_Computador,")
        SQL.AppendLine("       Computador.Ds_Serie,")
        SQL.AppendLine("       Computador.Ic_Sincronizado,")
        SQL.AppendLine("       Computador.Dt_MaximaEnvioNfeOffLine,")
        SQL.AppendLine("       Computador.No_VersaoTLS,")
        SQL.AppendLine("       Computador.Qt_MinutoNfeOffLine,")
        SQL.AppendLine("       Computador.Ds_PortaSerial,")
        SQL.AppendLine("       Computador.Ds_CaminhoBaseGunnebo,")
        SQL.AppendLine("       Computador.Ds_IPServidorGunnebo,")
        SQL.AppendLine("       Computador.No_PDVGunnebo,")
        SQL.AppendLine("       Computador.Qt_SegundosEntrarOffLine,")
        SQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        SQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        SQL.AppendLine("       ParametroImpressora.No_TipoImpresso,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM Computador")
        SQL.AppendLine("       LEFT JOIN ParametroImpressora On ParametroImpressora.Cd_PessoaUsuaria = Computador.Cd_PessoaUsuaria")
        SQL.AppendLine("	                                 And ParametroImpressora.Nm_Computador = Computador.Nm_Computador")
        SQL.AppendLine("	                                 And ParametroImpressora.Ds_Serie = Computador.Ds_Serie")

        Dim Primeira As Boolean

        ' A CdPessoaUsuaria of zero is treated as "no filter", so a lookup with zero would match
        ' every user's computers.
        If CdPessoaUsuaria <> 0 Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmComputador.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Nm_Computador) Like @NmComputador")
        End If

        If DsSerie.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Ds_Serie) Like @DsSerie")
        End If

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Produces the same column list, join and filters as _obterSQLSelect, so an existence check
    ''' here fetches whole rows rather than a count. Zero or blank key parts drop their condition
    ''' and widen the match.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Computador.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Computador.Ds_Certificado,")
        SQL.AppendLine("       Computador.Nm_Computador,")
        SQL.AppendLine("       Computador.Ds_Serie,")
        SQL.AppendLine("       Computador.Ic_Sincronizado,")
        SQL.AppendLine("       Computador.Dt_MaximaEnvioNfeOffLine,")
        SQL.AppendLine("       Computador.No_VersaoTLS,")
        SQL.AppendLine("       Computador.Qt_MinutoNfeOffLine,")
        SQL.AppendLine("       Computador.Ds_PortaSerial,")
        SQL.AppendLine("       Computador.Ds_CaminhoBaseGunnebo,")
        SQL.AppendLine("       Computador.Ds_IPServidorGunnebo,")
        SQL.AppendLine("       Computador.No_PDVGunnebo,")
        SQL.AppendLine("       Computador.Qt_SegundosEntrarOffLine,")
        SQL.AppendLine("       ParametroImpressora.No_ModeloImpressora,")
        SQL.AppendLine("       ParametroImpressora.Ds_PortaOuIP,")
        SQL.AppendLine("       ParametroImpressora.No_TipoImpresso,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Computador")
        SQL.AppendLine("       LEFT JOIN ParametroImpressora On ParametroImpressora.Cd_PessoaUsuaria = Computador.Cd_PessoaUsuaria")
        SQL.AppendLine("	                                 And ParametroImpressora.Nm_Computador = Computador.Nm_Computador")
        SQL.AppendLine("	                                 And ParametroImpressora.Ds_Serie = Computador.Ds_Serie")

        Dim Primeira As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmComputador.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Nm_Computador) Like @NmComputador")
        End If

        If DsSerie.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Ds_Serie) Like @DsSerie")
        End If

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Returns only the checksum, with the same join and filters as the full SELECTs. The value can
    ''' therefore be compared with the No_CheckSum read earlier by those queries to tell whether a
    ''' computer's row or its printer parameters changed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsSerie As String, ByRef NmComputador As String) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Computador")
        SQL.AppendLine("LEFT JOIN ParametroImpressora On ParametroImpressora.Cd_PessoaUsuaria = Computador.Cd_PessoaUsuaria")
        SQL.AppendLine("	                                 And ParametroImpressora.Nm_Computador = Computador.Nm_Computador")
        SQL.AppendLine("	                                 And ParametroImpressora.Ds_Serie = Computador.Ds_Serie")

        Dim Primeira As Boolean

        ' The filter rules match the other SELECT builders. This keeps the checksum row set
        ' aligned with the rows whose checksum was stored.
        If CdPessoaUsuaria <> 0 Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NmComputador.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Nm_Computador) Like @NmComputador")
        End If

        If DsSerie.Trim <> "" Then
            If Not Primeira Then
                SQL.AppendLine("WHERE    ")
                Primeira = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(Computador.Ds_Serie) Like @DsSerie")
        End If

        Return SQL.ToString

    End Function

#End Region

#Region "INSERT"

    ''' <summary>
    ''' Inserts only into Computador; printer parameters are not written by this statement. Every
    ''' placeholder must be bound, including nullable columns such as Dt_MaximaEnvioNfeOffLine.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("INSERT INTO Computador")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ds_Certificado")
        SQL.AppendLine("           ,Nm_Computador")
        SQL.AppendLine("           ,Ds_Serie")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Dt_MaximaEnvioNfeOffLine")
        SQL.AppendLine("           ,No_VersaoTLS")
        SQL.AppendLine("           ,Qt_MinutoNfeOffLine")
        SQL.AppendLine("           ,Ds_PortaSerial")
        SQL.AppendLine("           ,Ds_CaminhoBaseGunnebo")
        SQL.AppendLine("           ,Ds_IPServidorGunnebo")
        SQL.AppendLine("           ,No_PDVGunnebo")
        SQL.AppendLine("           ,Qt_SegundosEntrarOffLine)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ds_Certificado")
        SQL.AppendLine("           ,@Nm_Computador")
        SQL.AppendLine("           ,@Ds_Serie")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Dt_MaximaEnvioNfeOffLine")
        SQL.AppendLine("           ,@No_VersaoTLS")
        SQL.AppendLine("           ,@Qt_MinutoNfeOffLine")
        SQL.AppendLine("           ,@Ds_PortaSerial")
        SQL.AppendLine("           ,@Ds_CaminhoBaseGunnebo")
        SQL.AppendLine("           ,@Ds_IPServidorGunnebo")
        SQL.AppendLine("           ,@No_PDVGunnebo")
        SQL.AppendLine("           ,@Qt_SegundosEntrarOffLine)")

        Return SQL.ToString

    End Function

#End Region

#Region "UPDATE"

    ''' <summary>
    ''' Overwrites all non-key columns of one computer. The three key columns are used only in the
    ''' WHERE clause, so this statement cannot rename a computer or move it to another user or
    ''' series.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update  Computador")
        SQL.AppendLine("SET     Ds_Certificado = @Ds_Certificado")
        SQL.AppendLine("       ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("       ,Dt_MaximaEnvioNfeOffLine = @Dt_MaximaEnvioNfeOffLine")
        SQL.AppendLine("       ,No_VersaoTLS = @No_VersaoTLS")
        SQL.AppendLine("       ,Qt_MinutoNfeOffLine = @Qt_MinutoNfeOffLine")
        SQL.AppendLine("       ,Ds_PortaSerial = @Ds_PortaSerial")
        SQL.AppendLine("       ,Ds_CaminhoBaseGunnebo =@Ds_CaminhoBaseGunnebo")
        SQL.AppendLine("       ,Ds_IPServidorGunnebo =@Ds_IPServidorGunnebo")
        SQL.AppendLine("       ,No_PDVGunnebo =@No_PDVGunnebo")
        SQL.AppendLine("       ,Qt_SegundosEntrarOffLine =@Qt_SegundosEntrarOffLine")
        ' Unlike the filtered SELECTs, the key here is matched with exact,
        ' case-sensitive-per-collation equality and no Upper or Like. A value that differs from
        ' the stored one updates zero rows.
        SQL.AppendLine("WHERE   Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("        And Nm_Computador = @Nm_Computador")
        SQL.AppendLine("        And Ds_Serie = @Ds_Serie")

        Return SQL.ToString

    End Function

#End Region

#Region "DELETE"

    ''' <summary>
    ''' Removes only the Computador row matched by the exact three-part key. ParametroImpressora
    ''' rows for the same key are not touched by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Computador")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Nm_Computador = @Nm_Computador")
        SQL.AppendLine("       And Ds_Serie = @Ds_Serie")

        Return SQL.ToString

    End Function

#End Region

#Region "MISC"

    ''' <summary>
    ''' Reads the offline deadline for one computer; a NULL result is what
    ''' _colocarEmissaoNfceEmOnLineSQL leaves behind. A missing row returns no result at all.
    ''' </summary>
    Friend Shared Function _verificarSeComputadorVaiFazerNotaOffLineSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Dt_MaximaEnvioNfeOffLine")
        ' With (NoLock) reads without waiting on locks, so the value may reflect an uncommitted
        ' update from another session.
        SQL.AppendLine("FROM   Computador With (NoLock)")
        SQL.AppendLine("WHERE  Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("       And Computador.Nm_Computador = @NmComputador")
        SQL.AppendLine("       And Computador.Ds_Serie = @DsSerie")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Starts an offline window by setting the deadline to the database server's current time plus
    ''' Qt_MinutoNfeOffLine minutes. When that column is NULL, 20 minutes is used instead.
    ''' </summary>
    Friend Shared Function _colocarEmissaoNfceEmOffLineSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UpDate Computador")
        ' Example: with GetDate() at 10:00, a Qt_MinutoNfeOffLine of NULL gives 10:20 and a value
        ' of 45 gives 10:45. Running it again restarts the window from the new current time.
        SQL.AppendLine("Set    Dt_MaximaEnvioNfeOffLine = DateAdd(MINUTE,IsNull(Qt_MinutoNfeOffLine,20),GetDate())")
        SQL.AppendLine("WHERE  Computador.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Computador.Nm_Computador = @NmComputador")
        SQL.AppendLine("       And Computador.Ds_Serie = @DsSerie")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Ends the offline window by clearing the deadline to NULL for the exact three-part key.
    ''' </summary>
    Friend Shared Function _colocarEmissaoNfceEmOnLineSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UpDate Computador")
        SQL.AppendLine("Set    Dt_MaximaEnvioNfeOffLine = NULL")
        SQL.AppendLine("WHERE  Computador.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Computador.Nm_Computador = @NmComputador")
        SQL.AppendLine("       And Computador.Ds_Serie = @DsSerie")

        Return SQL.ToString

    End Function

    Friend Shared Function _ObterTempoParaEntrarOffLineSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Qt_SegundosEntrarOffLine")
        SQL.AppendLine("FROM   Computador With (NoLock)")
        SQL.AppendLine("WHERE  Computador.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        SQL.AppendLine("       And Computador.Nm_Computador = @NmComputador")
        SQL.AppendLine("       And Computador.Ds_Serie = @DsSerie")

        Return SQL.ToString

    End Function

#End Region

End Class
