' Builds the SQL text used to read, insert, update and delete rows of Lembrete, whose rows are
' identified by the pair Cd_Lembrete and Cd_Pessoa, and to maintain two integrity values for that
' table. The select builders join Usuario to return Nm_Usuario and add a filter for each key
' argument that is not 0. These selects also return a BINARY_CHECKSUM(*) column, and
' _obterNoCheckSumSQLSelect computes the same value over the same join, so the two can be compared
' to detect a change after a read. The other methods return fixed statements with named parameters
' for the caller to bind. The two checksum pairs work as in the layout table: an update stores a
' value, and the matching validate query returns zero while that stored value still matches.
Imports System.Text

Friend Class LembreteDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim cSQL As New StringBuilder

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Both parameters default to 0, and 0 means "no filter". Calling with no arguments therefore
    ''' returns every reminder that has a matching user.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdLembrete As Integer = Nothing, Optional CdPessoa As Integer = Nothing) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Lembrete.Cd_Lembrete,")
        cSQL.AppendLine("       Lembrete.Cd_Pessoa,")
        cSQL.AppendLine("       Lembrete.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Lembrete.Cd_Usuario,")
        cSQL.AppendLine("       Lembrete.Dt_Lembrete,")
        cSQL.AppendLine("       Lembrete.Ic_Sincronizado,")
        cSQL.AppendLine("       Lembrete.Nm_Assunto,")
        cSQL.AppendLine("       Lembrete.No_Documento,")
        cSQL.AppendLine("       Lembrete.No_TipoDocumento,")
        cSQL.AppendLine("       Lembrete.Te_Lembrete,")
        ' Nm_Usuario is the only column taken from Usuario, and it is available only because of
        ' the join below.
        cSQL.AppendLine("       Usuario.Nm_Usuario,")
        ' Because the FROM clause includes the join, BINARY_CHECKSUM(*) covers the Usuario columns
        ' as well as the Lembrete columns. A change to the joined user row therefore also changes
        ' No_CheckSum.
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Lembrete")
        ' The inner join matches on both Cd_PessoaUsuaria and Cd_Usuario, so a reminder with no
        ' matching Usuario row is left out of the result.
        cSQL.AppendLine("       INNER JOIN Usuario On Usuario.Cd_PessoaUsuaria = Lembrete.Cd_PessoaUsuaria")
        cSQL.AppendLine("       And Usuario.Cd_Usuario = Lembrete.Cd_Usuario")

        ' lPrimeiro records whether WHERE has already been written, so that a second filter is
        ' joined with And. For example, CdLembrete = 7 and CdPessoa = 3 give "WHERE
        ' Lembrete.Cd_Lembrete=@CdLembrete And Lembrete.Cd_Pessoa=@CdPessoa". CdLembrete = 0 and
        ' CdPessoa = 3 give only the Cd_Pessoa condition after WHERE.
        Dim lPrimeiro As Boolean
        If CdLembrete <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Lembrete=@CdLembrete")
        End If
        If CdPessoa <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            ' The select filters use @CdLembrete and @CdPessoa, with no underscores, while the
            ' insert, update, delete and checksum statements use @Cd_Lembrete and @Cd_Pessoa.
            cSQL.AppendLine("Lembrete.Cd_Pessoa=@CdPessoa")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect. The ByRef arguments are only read to choose
    ''' the filters, so passing 0 for either one drops that condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Lembrete.Cd_Lembrete,")
        cSQL.AppendLine("       Lembrete.Cd_Pessoa,")
        cSQL.AppendLine("       Lembrete.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Lembrete.Cd_Usuario,")
        cSQL.AppendLine("       Lembrete.Dt_Lembrete,")
        cSQL.AppendLine("       Lembrete.Ic_Sincronizado,")
        cSQL.AppendLine("       Lembrete.Nm_Assunto,")
        cSQL.AppendLine("       Lembrete.No_Documento,")
        cSQL.AppendLine("       Lembrete.No_TipoDocumento,")
        cSQL.AppendLine("       Lembrete.Te_Lembrete,")
        cSQL.AppendLine("       Usuario.Nm_Usuario,")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Lembrete")
        cSQL.AppendLine("       INNER JOIN Usuario On Usuario.Cd_PessoaUsuaria = Lembrete.Cd_PessoaUsuaria")
        cSQL.AppendLine("       And Usuario.Cd_Usuario = Lembrete.Cd_Usuario")
        Dim lPrimeiro As Boolean
        If CdLembrete <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Lembrete=@CdLembrete")
        End If
        If CdPessoa <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Pessoa=@CdPessoa")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Unlike the other selects, this one has no join and no checksum column. It can therefore find
    ''' a reminder whose user row is missing, which _obterSQLSelect would not return.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       Lembrete.Cd_PessoaUsuaria,")
        cSQL.AppendLine("       Lembrete.Cd_Pessoa,")
        cSQL.AppendLine("       Lembrete.Cd_Lembrete,")
        cSQL.AppendLine("       Lembrete.Cd_Usuario,")
        cSQL.AppendLine("       Lembrete.Dt_Lembrete,")
        cSQL.AppendLine("       Lembrete.Ic_Sincronizado,")
        cSQL.AppendLine("       Lembrete.Nm_Assunto,")
        cSQL.AppendLine("       Lembrete.No_Documento,")
        cSQL.AppendLine("       Lembrete.No_TipoDocumento,")
        cSQL.AppendLine("       Lembrete.Te_Lembrete")
        cSQL.AppendLine("FROM   Lembrete")
        Dim lPrimeiro As Boolean
        If CdLembrete <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Lembrete=@CdLembrete")
        End If
        If CdPessoa <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Pessoa=@CdPessoa")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same join and filters as the full select, so the checksum it returns is comparable
    ''' with the No_CheckSum column read earlier for the same reminder.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT ")
        cSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        cSQL.AppendLine("FROM   Lembrete")
        cSQL.AppendLine("       INNER JOIN Usuario On Usuario.Cd_PessoaUsuaria = Lembrete.Cd_PessoaUsuaria")
        cSQL.AppendLine("       And Usuario.Cd_Usuario = Lembrete.Cd_Usuario")
        Dim lPrimeiro As Boolean
        If CdLembrete <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Lembrete=@CdLembrete")
        End If
        If CdPessoa <> 0 Then
            If lPrimeiro = False Then
                cSQL.AppendLine("WHERE    ")
                lPrimeiro = True
            Else
                cSQL.AppendLine("         And ")
            End If
            cSQL.AppendLine("Lembrete.Cd_Pessoa=@CdPessoa")
        End If

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Cd_Lembrete is supplied by the caller as a parameter and is not generated by this statement.
    ''' No_CheckSumPAF is left unset until _selectUpDateCheckSumDeRegistroPAFSQL runs for the row.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("INSERT INTO Lembrete")
        cSQL.AppendLine("           (Cd_Lembrete")
        cSQL.AppendLine("           ,Cd_Pessoa")
        cSQL.AppendLine("           ,Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,Cd_Usuario")
        cSQL.AppendLine("           ,Dt_Lembrete")
        cSQL.AppendLine("           ,Ic_Sincronizado")
        cSQL.AppendLine("           ,Nm_Assunto")
        cSQL.AppendLine("           ,No_Documento")
        cSQL.AppendLine("           ,No_TipoDocumento")
        cSQL.AppendLine("           ,Te_Lembrete)")
        cSQL.AppendLine("VALUES")
        cSQL.AppendLine("           (@Cd_Lembrete")
        cSQL.AppendLine("           ,@Cd_Pessoa")
        cSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        cSQL.AppendLine("           ,@Cd_Usuario")
        cSQL.AppendLine("           ,@Dt_Lembrete")
        cSQL.AppendLine("           ,@Ic_Sincronizado")
        cSQL.AppendLine("           ,@Nm_Assunto")
        cSQL.AppendLine("           ,@No_Documento")
        cSQL.AppendLine("           ,@No_TipoDocumento")
        cSQL.AppendLine("           ,@Te_Lembrete)")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Cd_Lembrete and Cd_Pessoa appear only in the WHERE clause, so they cannot be changed here.
    ''' Both must match for a row to be updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("Update Lembrete")
        cSQL.AppendLine("SET    Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        cSQL.AppendLine("      ,Cd_Usuario = @Cd_Usuario")
        cSQL.AppendLine("      ,Dt_Lembrete = @Dt_Lembrete")
        cSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        cSQL.AppendLine("      ,Nm_Assunto = @Nm_Assunto")
        cSQL.AppendLine("      ,No_Documento = @No_Documento")
        cSQL.AppendLine("      ,No_TipoDocumento = @No_TipoDocumento")
        cSQL.AppendLine("      ,Te_Lembrete = @Te_Lembrete")
        cSQL.AppendLine("WHERE  Cd_Lembrete = @Cd_Lembrete")
        cSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' A row is deleted only when both Cd_Lembrete and Cd_Pessoa match. The count stored in
    ''' CheckSumTabela is left unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("DELETE ")
        cSQL.AppendLine("FROM   Lembrete")
        cSQL.AppendLine("WHERE  Cd_Lembrete = @Cd_Lembrete")
        cSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' The checksum starts with a constant literal and then covers the eight non-key columns, so it
    ''' excludes Cd_Lembrete and Cd_Pessoa. The argument list and its order must stay identical to
    ''' the one in _selectValidarCheckSumDeRegistroPAFSQL, because BINARY_CHECKSUM is sensitive to
    ''' argument order.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("Update Lembrete")
        cSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria")
        cSQL.AppendLine("      ,Cd_Usuario")
        cSQL.AppendLine("      ,Dt_Lembrete")
        cSQL.AppendLine("      ,Ic_Sincronizado")
        cSQL.AppendLine("      ,Nm_Assunto")
        cSQL.AppendLine("      ,No_Documento")
        cSQL.AppendLine("      ,No_TipoDocumento")
        cSQL.AppendLine("      ,Te_Lembrete)")
        cSQL.AppendLine("WHERE  Cd_Lembrete = @Cd_Lembrete")
        cSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current number of reminder rows, not a hash, in the CheckSumTabela row named
    ''' Lembrete. It needs to run again after inserts and deletes so that the table validation
    ''' returns 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("UPDATE CheckSumTabela")
        cSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Lembrete)")
        cSQL.AppendLine("WHERE  Nm_Tabela = 'Lembrete'")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. For example, 10 rows against a stored 10
    ''' gives 0, and one delete without a refresh gives -1. If CheckSumTabela has no Lembrete row,
    ''' the result is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        cSQL.AppendLine("                             FROM   CheckSumTabela")
        cSQL.AppendLine("                            WHERE  Nm_Tabela = 'Lembrete') As Qt_DiferencaCheckSum")
        cSQL.AppendLine("FROM   Lembrete")

        Return cSQL.ToString
    End Function

    ''' <summary>
    ''' Returns 0 when the stored No_ChecksumPAF still equals the checksum recomputed from the same
    ''' literal and columns. Any edit to those columns made without calling
    ''' _selectUpDateCheckSumDeRegistroPAFSQL gives a nonzero result, and an unknown key gives no
    ''' row.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim cSQL As New StringBuilder

        cSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_PessoaUsuaria")
        cSQL.AppendLine("      ,Cd_Usuario")
        cSQL.AppendLine("      ,Dt_Lembrete")
        cSQL.AppendLine("      ,Ic_Sincronizado")
        cSQL.AppendLine("      ,Nm_Assunto")
        cSQL.AppendLine("      ,No_Documento")
        cSQL.AppendLine("      ,No_TipoDocumento")
        cSQL.AppendLine("      ,Te_Lembrete)")
        cSQL.AppendLine("FROM   Lembrete")
        cSQL.AppendLine("WHERE  Cd_Lembrete = @Cd_Lembrete")
        cSQL.AppendLine("       And Cd_Pessoa = @Cd_Pessoa")

        Return cSQL.ToString
    End Function

End Class
