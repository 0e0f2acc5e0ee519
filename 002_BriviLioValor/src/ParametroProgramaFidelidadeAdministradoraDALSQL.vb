Friend Class ParametroProgramaFidelidadeAdministradoraDALSQL

    ''' <summary>
    ''' Returns an empty string, because the builder receives no text before ToString.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim str As New System.Text.StringBuilder
        Return str.ToString
    End Function

    ''' <summary>
    ''' Selects every column plus a row checksum. A key left at its default of 0 adds no filter, so
    ''' a call with no arguments reads the whole table, and (0, 7) reads the rows whose program key
    ''' is 7 for any user.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                                Optional ByVal CdProgramaFidelidadeAdministradora As Integer = 0) As String
        Dim str As New System.Text.StringBuilder
        ' Starts False and becomes True once WHERE is written, so the first nonzero key opens the
        ' clause and the second is joined with And. With both keys set, the text ends with the
        ' user predicate, then And, then the program predicate.
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoPOS,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoTEF,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCheque,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoDinheiro,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_RegraAcumulo,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_BDFezAtualizacao,")
        ' SQL Server computes BINARY_CHECKSUM(*) over all of the row's columns. The resulting
        ' No_CheckSum can be compared with the value from _obterNoCheckSumSQLSelect for the same
        ' row to detect a change since it was read. A different value means the row changed, but
        ' an equal value does not strictly prove that it did not.
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        ' Only a nonzero key becomes a predicate, so a key stored as 0 cannot be picked out by
        ' these reads.
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If


        ' With both keys 0 the text ends at the FROM line and returns every row.
        Return str.ToString
    End Function
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both keys are required arguments.
    ''' Although they are passed ByRef, they are only read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoPOS,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoTEF,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCheque,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoDinheiro,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_RegraAcumulo,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_BDFezAtualizacao,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Applies the same nonzero-key filter rules as the other reads, but the column list leaves out
    ''' the checksum, so only the stored data comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoPOS,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCartaoTEF,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoCheque,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_AceitoEmRecebimentoDinheiro,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_RegraAcumulo,")
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.Ic_Sincronizado,")
        ' This column has no trailing comma because it is the last one before FROM, so a column
        ' added after it needs a comma here.
        str.AppendLine("       ParametroProgramaFidelidadeAdministradora.No_BDFezAtualizacao")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Returns only the checksum column under the same filter rules. A caller can compare a row's
    ''' current No_CheckSum with an earlier one without fetching the data. With both keys 0 it
    ''' yields one checksum per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdProgramaFidelidadeAdministradora As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdProgramaFidelidadeAdministradora <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidadeAdministradora.Cd_ProgramaFidelidadeAdministradora=@CdProgramaFidelidadeAdministradora")
        End If


        Return str.ToString
    End Function
    Friend Shared Function _consultarSQLInsert() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("INSERT INTO ParametroProgramaFidelidadeAdministradora")
        str.AppendLine("           (Cd_PessoaUsuaria")
        str.AppendLine("           ,Cd_ProgramaFidelidadeAdministradora")
        str.AppendLine("           ,Ic_AceitoEmRecebimentoCartaoPOS")
        str.AppendLine("           ,Ic_AceitoEmRecebimentoCartaoTEF")
        str.AppendLine("           ,Ic_AceitoEmRecebimentoCheque")
        str.AppendLine("           ,Ic_AceitoEmRecebimentoDinheiro")
        str.AppendLine("           ,No_RegraAcumulo")
        str.AppendLine("           ,Ic_Sincronizado")
        str.AppendLine("           ,No_BDFezAtualizacao)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Cd_ProgramaFidelidadeAdministradora")
        str.AppendLine("           ,@Ic_AceitoEmRecebimentoCartaoPOS")
        str.AppendLine("           ,@Ic_AceitoEmRecebimentoCartaoTEF")
        str.AppendLine("           ,@Ic_AceitoEmRecebimentoCheque")
        str.AppendLine("           ,@Ic_AceitoEmRecebimentoDinheiro")
        str.AppendLine("           ,@No_RegraAcumulo")
        str.AppendLine("           ,@Ic_Sincronizado")
        str.AppendLine("           ,@No_BDFezAtualizacao)")

        Return str.ToString
    End Function
    ''' <summary>
    ''' Overwrites the seven non-key columns of the row matching both keys. The key columns are
    ''' never changed, and if no row matches, nothing is updated.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("Update ParametroProgramaFidelidadeAdministradora")
        str.AppendLine("SET    Ic_AceitoEmRecebimentoCartaoPOS = @Ic_AceitoEmRecebimentoCartaoPOS")
        str.AppendLine("      ,Ic_AceitoEmRecebimentoCartaoTEF = @Ic_AceitoEmRecebimentoCartaoTEF")
        str.AppendLine("      ,Ic_AceitoEmRecebimentoCheque = @Ic_AceitoEmRecebimentoCheque")
        str.AppendLine("      ,Ic_AceitoEmRecebimentoDinheiro = @Ic_AceitoEmRecebimentoDinheiro")
        str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        str.AppendLine("      ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        str.AppendLine("      ,No_RegraAcumulo = @No_RegraAcumulo")
        ' Both key predicates are always present here, unlike in the reads, so a key of 0 matches
        ' only a row stored with 0 and never the whole table.
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        Return str.ToString
    End Function
    ''' <summary>
    ''' Deletes by the full key pair, using the same underscore parameter names as the update, and
    ''' both parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("DELETE ")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        str.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @Cd_ProgramaFidelidadeAdministradora")
        Return str.ToString
    End Function

    Friend Shared Function _consultarRegraAcumuloSQL() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("SELECT ")
        ' IsNull turns a NULL No_RegraAcumulo into 0, so a matching row always yields a value.
        ' When no row matches the pair, the result has no rows rather than a 0.
        str.AppendLine("       IsNull(No_RegraAcumulo,0) As No_RegraAcumulo")
        str.AppendLine("FROM   ParametroProgramaFidelidadeAdministradora")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        str.AppendLine("       And Cd_ProgramaFidelidadeAdministradora = @CdProgramaFidelidadeAdministradora")
        Return str.ToString
    End Function
End Class
