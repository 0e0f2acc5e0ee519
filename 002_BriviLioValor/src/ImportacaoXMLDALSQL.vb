Friend Class ImportacaoXMLDALSQL

#Region " Atributos "


#End Region

#Region " Métodos "

#Region " Identificador "

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        Return stTextoSQL.ToString
    End Function
#End Region

#Region " ImportacaoXML "

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaRemetente As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DsChaveNfe As String = "", Optional ByVal DtEmissaoInicial As Date = Nothing, Optional ByVal DtEmissaoFinal As Date = Nothing, Optional ByVal NoNota As Integer = Nothing) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean
        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaRemetente,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaTransportador,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaUsuaria,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ds_ChaveNfe,")
        stTextoSQL.AppendLine("       ImportacaoXML.Dt_Emissao,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ic_Sincronizado,")
        stTextoSQL.AppendLine("       ImportacaoXML.No_Nota,")
        stTextoSQL.AppendLine("       ImportacaoXML.Vl_Total,")
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")

        If CdPessoaRemetente <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Cd_PessoaRemetente=@CdPessoaRemetente")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        ' Trim is called on DsChaveNfe, so the argument must be a string, not Nothing. A value of
        ' only spaces counts as absent.
        If DsChaveNfe.Trim() <> "" Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased; @DsChaveNfe is compared as bound. The caller
            ' therefore supplies any % or _ wildcards and the upper-case form needed to match.
            stTextoSQL.AppendLine("Upper(ImportacaoXML.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        ' Between includes both ends, so a row whose Dt_Emissao equals either bound matches. Both
        ' dates must be set for the range to apply.
        If DtEmissaoInicial <> Nothing And DtEmissaoFinal <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Dt_Emissao Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        ' A note number of 0 cannot be searched for, because 0 equals Nothing for Integer and the
        ' filter is skipped.
        If NoNota <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.No_Nota=@NoNota")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Looks up by the two key columns, but the text test is Like on the upper-cased key, so
    ''' without wildcards it acts as equality only for an upper-case bound value. A user code of 0
    ''' drops that filter and can return rows of several users.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaRemetente,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaTransportador,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaUsuaria,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ds_ChaveNfe,")
        stTextoSQL.AppendLine("       ImportacaoXML.Dt_Emissao,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ic_Sincronizado,")
        stTextoSQL.AppendLine("       ImportacaoXML.No_Nota,")
        stTextoSQL.AppendLine("       ImportacaoXML.Vl_Total,")
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")

        If CdPessoaUsuaria <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("Upper(ImportacaoXML.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filters as _obterSQLSelect with no checksum column, and lists Cd_PessoaUsuaria
    ''' first. Readers that take columns by position must follow this order, not the one in the
    ''' other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaUsuaria,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaRemetente,")
        stTextoSQL.AppendLine("       ImportacaoXML.Cd_PessoaTransportador,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ds_ChaveNfe,")
        stTextoSQL.AppendLine("       ImportacaoXML.Dt_Emissao,")
        stTextoSQL.AppendLine("       ImportacaoXML.Ic_Sincronizado,")
        stTextoSQL.AppendLine("       ImportacaoXML.No_Nota,")
        stTextoSQL.AppendLine("       ImportacaoXML.Vl_Total")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")

        If CdPessoaUsuaria <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("Upper(ImportacaoXML.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the matched rows. Because * covers every column,
    ''' including No_CheckSumPAF and the Ic_Corrigir flags, the value changes when any of them
    ''' changes.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DsChaveNfe As String) As String

        Dim stTextoSQL As New System.Text.StringBuilder
        Dim blnJaTemWhere As Boolean

        stTextoSQL.AppendLine("SELECT ")
        stTextoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")

        If CdPessoaUsuaria <> Nothing Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("ImportacaoXML.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If DsChaveNfe.Trim() <> "" Then
            If blnJaTemWhere = False Then
                stTextoSQL.AppendLine("WHERE    ")
                blnJaTemWhere = True
            Else
                stTextoSQL.AppendLine("         And ")
            End If
            stTextoSQL.AppendLine("Upper(ImportacaoXML.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        Return stTextoSQL.ToString
    End Function
    ''' <summary>
    ''' Each of the eight parameters must be bound. The Ic_Corrigir flags and No_CheckSumPAF are not
    ''' written by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("INSERT INTO ImportacaoXML")
        stTextoSQL.AppendLine("           (Cd_PessoaRemetente")
        stTextoSQL.AppendLine("           ,Cd_PessoaTransportador")
        stTextoSQL.AppendLine("           ,Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("           ,Ds_ChaveNfe")
        stTextoSQL.AppendLine("           ,Dt_Emissao")
        stTextoSQL.AppendLine("           ,Ic_Sincronizado")
        stTextoSQL.AppendLine("           ,No_Nota")
        stTextoSQL.AppendLine("           ,Vl_Total)")
        stTextoSQL.AppendLine("VALUES")
        stTextoSQL.AppendLine("           (@Cd_PessoaRemetente")
        stTextoSQL.AppendLine("           ,@Cd_PessoaTransportador")
        stTextoSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("           ,@Ds_ChaveNfe")
        stTextoSQL.AppendLine("           ,@Dt_Emissao")
        stTextoSQL.AppendLine("           ,@Ic_Sincronizado")
        stTextoSQL.AppendLine("           ,@No_Nota")
        stTextoSQL.AppendLine("           ,@Vl_Total)")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Finds the row by user code and exact Ds_ChaveNfe using =, not Like, so the key must match
    ''' exactly. Neither key column can be changed through this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("Update ImportacaoXML")
        stTextoSQL.AppendLine("SET    Cd_PessoaRemetente = @Cd_PessoaRemetente")
        stTextoSQL.AppendLine("      ,Cd_PessoaTransportador = @Cd_PessoaTransportador")
        stTextoSQL.AppendLine("      ,Dt_Emissao = @Dt_Emissao")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        stTextoSQL.AppendLine("      ,No_Nota = @No_Nota")
        stTextoSQL.AppendLine("      ,Vl_Total = @Vl_Total")
        stTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Deletes by exact user code and key. CheckSumTabela is not refreshed, so the table validation
    ''' returns -1 after one row is removed until _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("DELETE ")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")
        stTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return stTextoSQL.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed literal plus twenty-two row columns,
    ''' including the sixteen Ic_Corrigir flags that this class's insert and update never set. The
    ''' two key columns are left out of the hash.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("Update ImportacaoXML")
        ' This argument list must stay identical, in content and order, to the one in
        ' _selectValidarCheckSumDeRegistroPAFSQL. Adding a column to one but not the other makes
        ' every row report a nonzero difference.
        stTextoSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_PessoaRemetente")
        stTextoSQL.AppendLine("      ,Cd_PessoaTransportador")
        stTextoSQL.AppendLine("      ,Dt_Emissao")
        stTextoSQL.AppendLine("      ,Ic_CorrigirBairroRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirBairroTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCepRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCepTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCidadeRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCidadeTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirEnderecoRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirEnderecoTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirIERemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirIETransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirRazaoSocialRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirRazaoSocialTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirTelefoneRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirTelefoneTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirUFRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirUFTransportador")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado")
        stTextoSQL.AppendLine("      ,No_Nota")
        stTextoSQL.AppendLine("      ,Vl_Total)")
        stTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return stTextoSQL.ToString()
    End Function
    ''' <summary>
    ''' Saves the current ImportacaoXML row count on the CheckSumTabela row named ImportacaoXML. Run
    ''' it after inserts and deletes so that the table validation returns 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("UPDATE CheckSumTabela")
        stTextoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ImportacaoXML)")
        stTextoSQL.AppendLine("WHERE  Nm_Tabela = 'ImportacaoXML'")

        Return stTextoSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. For example, 40 rows with 40 stored gives
    ''' 0, and 41 gives 1. A missing CheckSumTabela row makes the subquery NULL, so the result is
    ''' NULL rather than 0.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        stTextoSQL.AppendLine("                             FROM   CheckSumTabela")
        stTextoSQL.AppendLine("                            WHERE  Nm_Tabela = 'ImportacaoXML') As Qt_DiferencaCheckSum")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")

        Return stTextoSQL.ToString()
    End Function

    ''' <summary>
    ''' Recomputes the record hash with the same literal and column list as the update above and
    ''' subtracts it from the stored No_ChecksumPAF. The result is 0 for an unchanged row, and no
    ''' row comes back when nothing has that exact user code and key.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim stTextoSQL As New System.Text.StringBuilder

        stTextoSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_PessoaRemetente")
        stTextoSQL.AppendLine("      ,Cd_PessoaTransportador")
        stTextoSQL.AppendLine("      ,Dt_Emissao")
        stTextoSQL.AppendLine("      ,Ic_CorrigirBairroRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirBairroTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCepRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCepTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCidadeRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirCidadeTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirEnderecoRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirEnderecoTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirIERemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirIETransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirRazaoSocialRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirRazaoSocialTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirTelefoneRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirTelefoneTransportador")
        stTextoSQL.AppendLine("      ,Ic_CorrigirUFRemetente")
        stTextoSQL.AppendLine("      ,Ic_CorrigirUFTransportador")
        stTextoSQL.AppendLine("      ,Ic_Sincronizado")
        stTextoSQL.AppendLine("      ,No_Nota")
        stTextoSQL.AppendLine("      ,Vl_Total)")
        stTextoSQL.AppendLine("FROM   ImportacaoXML")
        stTextoSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        stTextoSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return stTextoSQL.ToString()
    End Function

#End Region

#End Region

End Class
