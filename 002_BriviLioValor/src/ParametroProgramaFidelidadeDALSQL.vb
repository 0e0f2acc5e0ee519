Friend Class ParametroProgramaFidelidadeDALSQL

    ''' <summary>
    ''' Returns an empty string, because nothing is appended before ToString.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim str As New System.Text.StringBuilder
        Return str.ToString
    End Function

    ''' <summary>
    ''' Selects all columns and a row checksum. With the default CdPessoaUsuaria of 0, no WHERE is
    ''' written and every user's row is returned, while a value of 12 returns only rows whose
    ''' Cd_PessoaUsuaria is 12.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0) As String
        Dim str As New System.Text.StringBuilder
        ' Stays False until WHERE is appended, so the single user-key predicate is always preceded
        ' by WHERE.
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidade.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_EmailContatoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_TextoSobreDoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClienteBiometriaDigital,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoCodBarras,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoTarjaMagnetica,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCpfESenha,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorEtiquetaRFID,")
        str.AppendLine("       ParametroProgramaFidelidade.No_TipoContaFidelidade,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_Sincronizado,")
        ' SQL Server computes BINARY_CHECKSUM(*) across all of the row's columns. The resulting
        ' No_CheckSum can be compared with the value returned later by _obterNoCheckSumSQLSelect.
        ' A different value means the row changed, though an equal one does not strictly prove it
        ' is unchanged.
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidade")
        ' A value of 0 adds no filter, so a row stored with key 0 cannot be picked out through
        ' these reads.
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Returns the same text as _consultarSQLSelect for the given key. The ByRef argument is only
    ''' read here.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidade.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_EmailContatoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_TextoSobreDoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClienteBiometriaDigital,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoCodBarras,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoTarjaMagnetica,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCpfESenha,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorEtiquetaRFID,")
        str.AppendLine("       ParametroProgramaFidelidade.No_TipoContaFidelidade,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_Sincronizado,")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidade")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Applies the same filter as the other reads, but the columns stop at Ic_Sincronizado with no
    ''' checksum, so only stored data comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       ParametroProgramaFidelidade.Cd_PessoaUsuaria,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_EmailContatoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ds_TextoSobreDoSite,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClienteBiometriaDigital,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoCodBarras,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCartaoTarjaMagnetica,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorCpfESenha,")
        str.AppendLine("       ParametroProgramaFidelidade.Ic_IdentificarClientePorEtiquetaRFID,")
        str.AppendLine("       ParametroProgramaFidelidade.No_TipoContaFidelidade,")
        ' This is the last column before FROM and so has no trailing comma, which means a column
        ' added after it needs one.
        str.AppendLine("       ParametroProgramaFidelidade.Ic_Sincronizado")
        str.AppendLine("FROM   ParametroProgramaFidelidade")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Returns just the checksum column under the same filter rule, so a caller can recheck a row
    ''' without fetching its data. With key 0 it returns one checksum per row in the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer) As String
        Dim str As New System.Text.StringBuilder
        Dim mudouClausula As Boolean
        str.AppendLine("SELECT ")
        str.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        str.AppendLine("FROM   ParametroProgramaFidelidade")
        If CdPessoaUsuaria <> 0 Then
            If mudouClausula = False Then
                str.AppendLine("WHERE    ")
                mudouClausula = True
            Else
                str.AppendLine("         And ")
            End If
            str.AppendLine("ParametroProgramaFidelidade.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If


        Return str.ToString
    End Function
    ''' <summary>
    ''' Inserts a full row including the key, so all ten underscore-named @ parameters must be
    ''' bound.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("INSERT INTO ParametroProgramaFidelidade")
        str.AppendLine("           (Cd_PessoaUsuaria")
        str.AppendLine("           ,Ds_EmailContatoSite")
        str.AppendLine("           ,Ds_TextoSobreDoSite")
        str.AppendLine("           ,Ic_IdentificarClienteBiometriaDigital")
        str.AppendLine("           ,Ic_IdentificarClientePorCartaoCodBarras")
        str.AppendLine("           ,Ic_IdentificarClientePorCartaoTarjaMagnetica")
        str.AppendLine("           ,Ic_IdentificarClientePorCpfESenha")
        str.AppendLine("           ,Ic_IdentificarClientePorEtiquetaRFID")
        str.AppendLine("           ,No_TipoContaFidelidade")
        str.AppendLine("           ,Ic_Sincronizado)")
        str.AppendLine("VALUES")
        str.AppendLine("           (@Cd_PessoaUsuaria")
        str.AppendLine("           ,@Ds_EmailContatoSite")
        str.AppendLine("           ,@Ds_TextoSobreDoSite")
        str.AppendLine("           ,@Ic_IdentificarClienteBiometriaDigital")
        str.AppendLine("           ,@Ic_IdentificarClientePorCartaoCodBarras")
        str.AppendLine("           ,@Ic_IdentificarClientePorCartaoTarjaMagnetica")
        str.AppendLine("           ,@Ic_IdentificarClientePorCpfESenha")
        str.AppendLine("           ,@Ic_IdentificarClientePorEtiquetaRFID")
        str.AppendLine("           ,@No_TipoContaFidelidade")
        str.AppendLine("           ,@Ic_Sincronizado)")

        Return str.ToString
    End Function
    ''' <summary>
    ''' Overwrites the nine non-key columns of the row with the given user key. Cd_PessoaUsuaria
    ''' itself is never changed, and a key that matches no row updates nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("Update ParametroProgramaFidelidade")
        str.AppendLine("SET    Ds_EmailContatoSite = @Ds_EmailContatoSite")
        str.AppendLine("      ,Ds_TextoSobreDoSite = @Ds_TextoSobreDoSite")
        str.AppendLine("      ,Ic_IdentificarClienteBiometriaDigital = @Ic_IdentificarClienteBiometriaDigital")
        str.AppendLine("      ,Ic_IdentificarClientePorCartaoCodBarras = @Ic_IdentificarClientePorCartaoCodBarras")
        str.AppendLine("      ,Ic_IdentificarClientePorCartaoTarjaMagnetica = @Ic_IdentificarClientePorCartaoTarjaMagnetica")
        str.AppendLine("      ,Ic_IdentificarClientePorCpfESenha = @Ic_IdentificarClientePorCpfESenha")
        str.AppendLine("      ,Ic_IdentificarClientePorEtiquetaRFID = @Ic_IdentificarClientePorEtiquetaRFID")
        str.AppendLine("      ,No_TipoContaFidelidade = @No_TipoContaFidelidade")
        str.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        ' This filter is always present, so unlike in the reads, a key of 0 matches only a row
        ' stored with 0.
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return str.ToString
    End Function
    Friend Shared Function _consultarSQLDelete() As String
        Dim str As New System.Text.StringBuilder

        str.AppendLine("DELETE ")
        str.AppendLine("FROM   ParametroProgramaFidelidade")
        str.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return str.ToString
    End Function

End Class
