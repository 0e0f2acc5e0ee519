Friend Class NfeMDFeDALSQL

#Region "Consultar"

#Region "SQL Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim oSQL As New System.Text.StringBuilder()

        Return oSQL.ToString

    End Function

    ''' <summary>
    ''' Integer parameters defaulting to Nothing default to 0, which means "no filter". With every
    ''' filter at its default, no WHERE is emitted and every joined row is returned. DsChaveNFe must
    ''' not be Nothing, because Trim is called on it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                               Optional ByVal DsChaveNFe As String = "", _
                                               Optional ByVal NoMDFe As Integer = Nothing) As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("SELECT ")
        oSQL.AppendLine("       NfeMDFe.Cd_PessoaUsuaria,")
        oSQL.AppendLine("       NfeMDFe.Ds_ChaveNFe,")
        oSQL.AppendLine("       NfeMDFe.No_MDFe,")
        oSQL.AppendLine("       NfeMDFe.Vl_NFe,")
        oSQL.AppendLine("       NfeMDFe.Cd_CidadeDescarga,")
        ' The IBGE code and city name come from the joined Cidade row and are aliased so they read
        ' as the unloading city's fields.
        oSQL.AppendLine("       Cidade.Cd_CidadeIBGE As Cd_CidadeIBGEDescarga,")
        oSQL.AppendLine("       Cidade.Nm_Cidade As Nm_CidadeDescarga,")
        ' BINARY_CHECKSUM(*) hashes every column of the joined row. For the same row,
        ' _obterNoCheckSumSQLSelect yields the same value because it uses the same FROM, join and
        ' filters.
        oSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSQL.AppendLine("FROM   NfeMDFe")
        ' Being an inner join, it drops any NfeMDFe row whose Cd_CidadeDescarga has no matching
        ' Cidade.
        oSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = NfeMDFe.Cd_CidadeDescarga")

        ' Where records whether "WHERE" has already been written, so the first active filter gets
        ' "WHERE" and each later one gets "And". For example, CdPessoaUsuaria=5, DsChaveNFe="" and
        ' NoMDFe=12 give "WHERE" Cd_PessoaUsuaria=@CdPessoaUsuaria "And" No_MDFe=@NoMDFe, each on
        ' its own line.
        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' A key made only of spaces counts as blank and adds no filter.
        If DsChaveNFe.Trim <> "" Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            ' Only the column is uppercased, so the bound value is compared as given. It must be
            ' uppercase to match, and it may carry LIKE wildcards such as % for partial keys.
            oSQL.AppendLine("Upper(NfeMDFe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoMDFe <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.No_MDFe=@NoMDFe")
        End If

        Return oSQL.ToString

    End Function

#End Region

#End Region

#Region "Obter"

#Region "SQL Select"

    ''' <summary>
    ''' Produces the same statement as _consultarSQLSelect, but all three arguments are required.
    ''' They are passed ByRef and never assigned here, and DsChaveNFe must not be Nothing.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef DsChaveNFe As String, _
                                           ByRef NoMDFe As Integer) As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("SELECT ")
        oSQL.AppendLine("       NfeMDFe.Cd_PessoaUsuaria,")
        oSQL.AppendLine("       NfeMDFe.Ds_ChaveNFe,")
        oSQL.AppendLine("       NfeMDFe.No_MDFe,")
        oSQL.AppendLine("       NfeMDFe.Vl_NFe,")
        oSQL.AppendLine("       NfeMDFe.Cd_CidadeDescarga,")
        oSQL.AppendLine("       Cidade.Cd_CidadeIBGE As Cd_CidadeIBGEDescarga,")
        oSQL.AppendLine("       Cidade.Nm_Cidade As Nm_CidadeDescarga,")
        oSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSQL.AppendLine("FROM   NfeMDFe")
        oSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = NfeMDFe.Cd_CidadeDescarga")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("Upper(NfeMDFe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoMDFe <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.No_MDFe=@NoMDFe")
        End If

        Return oSQL.ToString

    End Function

#End Region

#End Region

#Region "Existe"

#Region "SQL Select"

    ''' <summary>
    ''' Selects only NfeMDFe columns, with no Cidade join and no checksum. It therefore also finds
    ''' rows whose unloading city has no Cidade match, which _obterSQLSelect would not return.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef DsChaveNFe As String, _
                                            ByRef NoMDFe As Integer) As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("SELECT ")
        oSQL.AppendLine("       NfeMDFe.Cd_PessoaUsuaria,")
        oSQL.AppendLine("       NfeMDFe.Ds_ChaveNFe,")
        oSQL.AppendLine("       NfeMDFe.No_MDFe,")
        oSQL.AppendLine("       NfeMDFe.Vl_NFe,")
        ' No trailing comma here, because this is the last selected column.
        oSQL.AppendLine("       NfeMDFe.Cd_CidadeDescarga")
        oSQL.AppendLine("FROM   NfeMDFe")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("Upper(NfeMDFe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoMDFe <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.No_MDFe=@NoMDFe")
        End If

        Return oSQL.ToString

    End Function

#End Region

#End Region

#Region "Obter NoCheckSum"

#Region "SQL Select"

    ''' <summary>
    ''' Returns just the checksum column, computed over the same joined row and filters as
    ''' _consultarSQLSelect and _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                               ByRef DsChaveNFe As String, _
                                               ByRef NoMDFe As Integer) As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("SELECT ")
        oSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        oSQL.AppendLine("FROM   NfeMDFe")
        oSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = NfeMDFe.Cd_CidadeDescarga")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNFe.Trim <> "" Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("Upper(NfeMDFe.Ds_ChaveNFe) Like @DsChaveNFe")
        End If
        If NoMDFe <> 0 Then
            If Where = False Then
                oSQL.AppendLine("WHERE    ")
                Where = True
            Else
                oSQL.AppendLine("         And ")
            End If
            oSQL.AppendLine("NfeMDFe.No_MDFe=@NoMDFe")
        End If

        Return oSQL.ToString

    End Function

#End Region

#End Region

#Region "Inserir"

    Friend Shared Function _consultarSQLInsert() As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("INSERT INTO NfeMDFe")
        oSQL.AppendLine("           (Cd_PessoaUsuaria")
        oSQL.AppendLine("           ,Ds_ChaveNFe")
        oSQL.AppendLine("           ,No_MDFe")
        oSQL.AppendLine("           ,Vl_NFe")
        oSQL.AppendLine("           ,Cd_CidadeDescarga)")
        oSQL.AppendLine("VALUES")
        oSQL.AppendLine("           (@Cd_PessoaUsuaria")
        oSQL.AppendLine("           ,@Ds_ChaveNFe")
        oSQL.AppendLine("           ,@No_MDFe")
        oSQL.AppendLine("           ,@Vl_NFe")
        oSQL.AppendLine("           ,@Cd_CidadeDescarga)")

        Return oSQL.ToString

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Only Vl_NFe and Cd_CidadeDescarga are changed. The three columns in the WHERE clause
    ''' identify the row and stay fixed.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("Update NfeMDFe")
        oSQL.AppendLine("SET    Vl_NFe = @Vl_NFe")
        oSQL.AppendLine("      ,Cd_CidadeDescarga = @Cd_CidadeDescarga")
        ' The row is matched by exact equality on all three key columns, unlike the select
        ' builders, which match the key with LIKE and skip zero or blank filters.
        oSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        oSQL.AppendLine("       And Ds_ChaveNFe = @Ds_ChaveNFe")
        oSQL.AppendLine("       And No_MDFe = @No_MDFe")

        Return oSQL.ToString

    End Function

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Removes rows by the same three-column exact match as the update, using the underscored
    ''' parameter names.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim oSQL As New System.Text.StringBuilder()

        oSQL.AppendLine("DELETE ")
        oSQL.AppendLine("FROM   NfeMDFe")
        oSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        oSQL.AppendLine("       And Ds_ChaveNFe = @Ds_ChaveNFe")
        oSQL.AppendLine("       And No_MDFe = @No_MDFe")

        Return oSQL.ToString

    End Function

#End Region

End Class
