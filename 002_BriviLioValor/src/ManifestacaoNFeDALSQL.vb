' Builds the SQL command text for the ManifestacaoNFe table: filtered reads, key lookups, insert,
' update, delete, NSU range queries and checksum maintenance. No method here runs a query. Each
' one returns a string with @-named placeholders, and the caller must bind a value for every
' placeholder that appears in the returned text. The filtered SELECT builders share one pattern:
' each argument's value only decides whether its clause is emitted, and a local flag makes the
' first emitted clause open with WHERE and later ones join with And. Parameter naming differs
' between builders, so the binder must follow each string exactly: SELECT filters use names
' without underscores, such as @CdPessoaUsuaria, while INSERT, UPDATE, DELETE and the per-record
' checksum commands use column-style names, such as @Cd_PessoaUsuaria.
Imports System.Text

''' <summary>
''' Holds only shared functions and no instance state, so calls can be made in any order and each
''' call returns fresh text.
''' </summary>
Friend Class ManifestacaoNFeDALSQL

#Region " GERADO PELO RSCGF "

#Region " GERAR ROTINA _consultarSQLSelectIdentificador "

    ''' <summary>
    ''' Nothing is appended to the builder, so this always returns an empty string.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sSQL As New StringBuilder
        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _consultarSQLSelect "

    ''' <summary>
    ''' Each filter is switched off by its default sentinel value: 0 for most integers, an empty
    ''' string for text, Nothing for the dates, and -1 for IcFoiBaixadoXml and NoTipoEvento. With
    ''' every argument left at its default, no WHERE is emitted and the query reads all rows of the
    ''' table. Any filter that is switched on adds a placeholder the caller must bind.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Int32 = 0, Optional NoNsu As Int32 = 0, Optional DsChaveNfe As String = "", Optional DsCnpjOuCpf As String = "", Optional HrEmissaoInicial As DateTime = Nothing, Optional HrEmissaoFinal As DateTime = Nothing, Optional IcFoiBaixadoXml As Int32 = -1, Optional NmPessoaEmitente As String = "", Optional NoNota As Int32 = 0, Optional NoSituacaoNfe As Int32 = 0, Optional NoTipoEvento As Int32 = -1, Optional NoTipoOperacao As Int32 = 0) As String
        Dim sSQL As New StringBuilder
        ' Stays False until the first active filter writes WHERE; every later filter then writes
        ' And instead. For example, CdPessoaUsuaria = 5 and NoNota = 10 produce "WHERE
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria And No_Nota=@NoNota", with the clauses in the order of
        ' the If blocks below.
        Dim sWhere As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ManifestacaoNFe.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_ChaveNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_CnpjOuCpf,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_DigestValue,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_InscricaoEstadual,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Justificativa,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Protocolo,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Autorizacao,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Emissao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_FoiBaixadoXml,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_Sincronizado,")
        sSQL.AppendLine("       ManifestacaoNFe.Nm_PessoaEmitente,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nota,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nsu,")
        sSQL.AppendLine("       ManifestacaoNFe.No_SituacaoNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoEvento,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoOperacao,")
        sSQL.AppendLine("       ManifestacaoNFe.No_VersaoLeiaute,")
        sSQL.AppendLine("       ManifestacaoNFe.Vl_Total,")
        ' Adds a row checksum over all of the table's columns as an extra result column, named
        ' No_CheckSum. For the same row, it matches the value returned by
        ' _obterNoCheckSumSQLSelect.
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   ManifestacaoNFe")

        If CdPessoaUsuaria <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_Nsu=@NoNsu")
        End If

        ' Only the column side is uppercased, and LIKE uses the bound value as its pattern.
        ' Matching ignores case only when that value is uppercase, and any % wildcards must
        ' already be inside the bound value. The same holds for the CNPJ/CPF and issuer-name
        ' filters.
        If DsChaveNfe <> String.Empty Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("Upper(ManifestacaoNFe.Ds_ChaveNfe) Like @DsChaveNfe")
        End If

        If DsCnpjOuCpf <> String.Empty Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("Upper(ManifestacaoNFe.Ds_CnpjOuCpf) Like @DsCnpjOuCpf")
        End If

        ' The date filter is emitted only when both bounds differ from Nothing, which is
        ' DateTime's default value; if only one bound is given, no date clause is added at all.
        If HrEmissaoInicial <> Nothing And HrEmissaoFinal <> Nothing Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           ' Converting Hr_Emissao to Date drops the time part, so the range covers whole days: a
           ' note issued late on the final day still matches, because it compares as that day's
           ' date.
           sSQL.AppendLine("Convert(Date,ManifestacaoNFe.Hr_Emissao) Between @HrEmissaoInicial AND @HrEmissaoFinal")
        End If

        ' Uses -1 rather than 0 as "no filter", so passing 0 filters for rows whose flag is 0.
        ' NoTipoEvento below uses -1 the same way.
        If IcFoiBaixadoXml <> -1 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Ic_FoiBaixadoXml=@IcFoiBaixadoXml")
        End If

        If NmPessoaEmitente <> String.Empty Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("Upper(ManifestacaoNFe.Nm_PessoaEmitente) Like @NmPessoaEmitente")
        End If

        If NoNota <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_Nota=@NoNota")
        End If

        ' Uses 0 as "no filter", so rows whose status is 0 cannot be selected through this
        ' parameter. The same applies to NoNota, NoNsu, NoTipoOperacao and CdPessoaUsuaria.
        If NoSituacaoNfe <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_SituacaoNfe=@NoSituacaoNfe")
        End If

        If NoTipoEvento <> -1 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_TipoEvento=@NoTipoEvento")
        End If

        If NoTipoOperacao <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_TipoOperacao=@NoTipoOperacao")
        End If

        ' The builder adds a line break after every fragment, so WHERE, And and each condition sit
        ' on separate lines, separated by whitespace.
        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _obterSQLSelect "

    ''' <summary>
    ''' Reads one record by its key pair, user plus NSU, and returns the same columns and checksum
    ''' as _consultarSQLSelect. The ByRef arguments are only read. A zero argument omits its
    ''' condition, so with both zero the query returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As String
        Dim sSQL As New StringBuilder
        Dim sWhere As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ManifestacaoNFe.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_ChaveNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_CnpjOuCpf,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_DigestValue,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_InscricaoEstadual,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Justificativa,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Protocolo,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Autorizacao,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Emissao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_FoiBaixadoXml,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_Sincronizado,")
        sSQL.AppendLine("       ManifestacaoNFe.Nm_PessoaEmitente,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nota,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nsu,")
        sSQL.AppendLine("       ManifestacaoNFe.No_SituacaoNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoEvento,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoOperacao,")
        sSQL.AppendLine("       ManifestacaoNFe.No_VersaoLeiaute,")
        sSQL.AppendLine("       ManifestacaoNFe.Vl_Total,")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   ManifestacaoNFe")

        ' This WHERE/And sequence repeats the pattern of _consultarSQLSelect, limited to the two
        ' key columns.
        If CdPessoaUsuaria <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_Nsu=@NoNsu")
        End If

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _existeSQLSelect "

    ''' <summary>
    ''' Same column list and key filter as _obterSQLSelect, but without the No_CheckSum column. An
    ''' existence check only needs to know whether a row comes back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As String
        Dim sSQL As New StringBuilder
        Dim sWhere As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ManifestacaoNFe.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_ChaveNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_CnpjOuCpf,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_DigestValue,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_InscricaoEstadual,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Justificativa,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Protocolo,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Autorizacao,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Emissao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_FoiBaixadoXml,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_Sincronizado,")
        sSQL.AppendLine("       ManifestacaoNFe.Nm_PessoaEmitente,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nota,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nsu,")
        sSQL.AppendLine("       ManifestacaoNFe.No_SituacaoNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoEvento,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoOperacao,")
        sSQL.AppendLine("       ManifestacaoNFe.No_VersaoLeiaute,")
        sSQL.AppendLine("       ManifestacaoNFe.Vl_Total")
        sSQL.AppendLine("FROM   ManifestacaoNFe")

        If CdPessoaUsuaria <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_Nsu=@NoNsu")
        End If

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _existePelaChaveSQLSelect "

    ''' <summary>
    ''' Looks a record up by user and access key instead of by NSU. The key is compared with exact
    ''' equality, not the Upper/LIKE match used by _consultarSQLSelect, so case and the full value
    ''' must match. An empty key omits that condition.
    ''' </summary>
    Friend Shared Function _existePelaChaveSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String) As String
        Dim sSQL As New StringBuilder
        Dim sWhere As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       ManifestacaoNFe.Cd_PessoaUsuaria,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_ChaveNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_CnpjOuCpf,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_DigestValue,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_InscricaoEstadual,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Justificativa,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_MotivoRejeicao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ds_Protocolo,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Autorizacao,")
        sSQL.AppendLine("       ManifestacaoNFe.Hr_Emissao,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_FoiBaixadoXml,")
        sSQL.AppendLine("       ManifestacaoNFe.Ic_Sincronizado,")
        sSQL.AppendLine("       ManifestacaoNFe.Nm_PessoaEmitente,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nota,")
        sSQL.AppendLine("       ManifestacaoNFe.No_Nsu,")
        sSQL.AppendLine("       ManifestacaoNFe.No_SituacaoNfe,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoEvento,")
        sSQL.AppendLine("       ManifestacaoNFe.No_TipoOperacao,")
        sSQL.AppendLine("       ManifestacaoNFe.No_VersaoLeiaute,")
        sSQL.AppendLine("       ManifestacaoNFe.Vl_Total")
        sSQL.AppendLine("FROM   ManifestacaoNFe")

        If CdPessoaUsuaria <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DsChaveNfe <> String.Empty Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Ds_ChaveNfe=@DsChaveNfe")
        End If

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _obterNoCheckSumSQLSelect "

    ''' <summary>
    ''' Returns only the row checksum, filtered by the same key pair as _obterSQLSelect. For an
    ''' unchanged row, the value equals the No_CheckSum read earlier; a change to any column
    ''' generally gives a different number.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Int32, ByRef NoNsu As Int32) As String
        Dim sSQL As New StringBuilder
        Dim sWhere As Boolean

        sSQL.AppendLine("SELECT ")
        sSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sSQL.AppendLine("FROM   ManifestacaoNFe")

        If CdPessoaUsuaria <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoNsu <> 0 Then
           If Not sWhere Then
              sSQL.AppendLine("WHERE    ")
              sWhere = True
           Else
              sSQL.AppendLine("         And ")
           End If
           sSQL.AppendLine("ManifestacaoNFe.No_Nsu=@NoNsu")
        End If

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _consultarSQLInsert "

    Friend Shared Function _consultarSQLInsert() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("INSERT INTO ManifestacaoNFe")
        sSQL.AppendLine("           (Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,Ds_ChaveNfe")
        sSQL.AppendLine("           ,Ds_CnpjOuCpf")
        sSQL.AppendLine("           ,Ds_DigestValue")
        sSQL.AppendLine("           ,Ds_InscricaoEstadual")
        sSQL.AppendLine("           ,Ds_Justificativa")
        sSQL.AppendLine("           ,Ds_MotivoRejeicao")
        sSQL.AppendLine("           ,Ds_Protocolo")
        sSQL.AppendLine("           ,Hr_Autorizacao")
        sSQL.AppendLine("           ,Hr_Emissao")
        sSQL.AppendLine("           ,Ic_FoiBaixadoXml")
        sSQL.AppendLine("           ,Ic_Sincronizado")
        sSQL.AppendLine("           ,Nm_PessoaEmitente")
        sSQL.AppendLine("           ,No_Nota")
        sSQL.AppendLine("           ,No_Nsu")
        sSQL.AppendLine("           ,No_SituacaoNfe")
        sSQL.AppendLine("           ,No_TipoEvento")
        sSQL.AppendLine("           ,No_TipoOperacao")
        sSQL.AppendLine("           ,No_VersaoLeiaute")
        sSQL.AppendLine("           ,Vl_Total)")
        sSQL.AppendLine("VALUES")
        sSQL.AppendLine("           (@Cd_PessoaUsuaria")
        sSQL.AppendLine("           ,@Ds_ChaveNfe")
        sSQL.AppendLine("           ,@Ds_CnpjOuCpf")
        sSQL.AppendLine("           ,@Ds_DigestValue")
        sSQL.AppendLine("           ,@Ds_InscricaoEstadual")
        sSQL.AppendLine("           ,@Ds_Justificativa")
        sSQL.AppendLine("           ,@Ds_MotivoRejeicao")
        sSQL.AppendLine("           ,@Ds_Protocolo")
        sSQL.AppendLine("           ,@Hr_Autorizacao")
        sSQL.AppendLine("           ,@Hr_Emissao")
        sSQL.AppendLine("           ,@Ic_FoiBaixadoXml")
        sSQL.AppendLine("           ,@Ic_Sincronizado")
        sSQL.AppendLine("           ,@Nm_PessoaEmitente")
        sSQL.AppendLine("           ,@No_Nota")
        sSQL.AppendLine("           ,@No_Nsu")
        sSQL.AppendLine("           ,@No_SituacaoNfe")
        sSQL.AppendLine("           ,@No_TipoEvento")
        sSQL.AppendLine("           ,@No_TipoOperacao")
        sSQL.AppendLine("           ,@No_VersaoLeiaute")
        sSQL.AppendLine("           ,@Vl_Total)")

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _consultarSQLUpdate "

    ''' <summary>
    ''' The key pair, Cd_PessoaUsuaria and No_Nsu, is left out of SET and used only in WHERE. A
    ''' record's user and NSU therefore cannot be changed through this command, and all 18 other
    ''' columns are overwritten, so every placeholder needs a value.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update ManifestacaoNFe")
        sSQL.AppendLine("SET    Ds_ChaveNfe = @Ds_ChaveNfe")
        sSQL.AppendLine("      ,Ds_CnpjOuCpf = @Ds_CnpjOuCpf")
        sSQL.AppendLine("      ,Ds_DigestValue = @Ds_DigestValue")
        sSQL.AppendLine("      ,Ds_InscricaoEstadual = @Ds_InscricaoEstadual")
        sSQL.AppendLine("      ,Ds_Justificativa = @Ds_Justificativa")
        sSQL.AppendLine("      ,Ds_MotivoRejeicao = @Ds_MotivoRejeicao")
        sSQL.AppendLine("      ,Ds_Protocolo = @Ds_Protocolo")
        sSQL.AppendLine("      ,Hr_Autorizacao = @Hr_Autorizacao")
        sSQL.AppendLine("      ,Hr_Emissao = @Hr_Emissao")
        sSQL.AppendLine("      ,Ic_FoiBaixadoXml = @Ic_FoiBaixadoXml")
        sSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_PessoaEmitente = @Nm_PessoaEmitente")
        sSQL.AppendLine("      ,No_Nota = @No_Nota")
        sSQL.AppendLine("      ,No_SituacaoNfe = @No_SituacaoNfe")
        sSQL.AppendLine("      ,No_TipoEvento = @No_TipoEvento")
        sSQL.AppendLine("      ,No_TipoOperacao = @No_TipoOperacao")
        sSQL.AppendLine("      ,No_VersaoLeiaute = @No_VersaoLeiaute")
        sSQL.AppendLine("      ,Vl_Total = @Vl_Total")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And No_Nsu = @No_Nsu")

        Return sSQL.ToString
    End Function

#End Region

#Region " GERAR ROTINA _consultarSQLDelete "

    ''' <summary>
    ''' Removes the row matching both key columns, with the same underscored parameter names as the
    ''' insert and update.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("DELETE ")
        sSQL.AppendLine("FROM   ManifestacaoNFe")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And No_Nsu = @No_Nsu")

        Return sSQL.ToString
    End Function

#End Region

#End Region

    Friend Shared Function _obterUltimoNsuSQL(CdPessoaUsuaria As Integer) As String

        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select IsNull(Max(No_Nsu),0) As NoNsu")
        sSQL.AppendLine("From   ManifestacaoNfe")
        sSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return sSQL.ToString

    End Function


    Friend Shared Function ObterMenorNsuSemXmlSQL(CdPessoaUsuaria As Integer) As String

        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select IsNULL(Min(No_Nsu),1) As No_Nsu")
        sSQL.AppendLine("From   ManifestacaoNFe")
        sSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sSQL.AppendLine("       And Ic_FoiBaixadoXml = 0")

        Return sSQL.ToString

    End Function

    ''' <summary>
    ''' Has no WHERE clause, so the minimum is taken across every user's rows. It yields 0 when the
    ''' table is empty.
    ''' </summary>
    Friend Shared Function ObterMenorNsuParaSavalNoBancoSQL() As String

        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Select IsNull(Min(No_Nsu),0)  As NoNsu")
        sSQL.AppendLine("From   ManifestacaoNfe")

        Return sSQL.ToString

    End Function

#Region " PAF - CHECKSUM "

    ''' <summary>
    ''' Stores a per-record checksum for the row found by user and access key. It combines a fixed
    ''' leading string with the listed columns. _selectValidarCheckSumDeRegistroPAFSQL recomputes
    ''' the same expression, so the constant and the column order must stay identical in both
    ''' methods.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update ManifestacaoNfe")
        sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_CNPJEmitente")
        sSQL.AppendLine("      ,Dt_Emissao")
        sSQL.AppendLine("      ,Ic_LancadoEmNotaEntrada")
        sSQL.AppendLine("      ,Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_EmitenteNfe")
        sSQL.AppendLine("      ,No_SituacaoManifestacao")
        sSQL.AppendLine("      ,No_SituacaoNfe")
        sSQL.AppendLine("      ,Vl_Nfe)")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' The table-level value is simply the row count, written into the CheckSumTabela row whose
    ''' Nm_Tabela is 'ManifestacaoNfe'. If that row does not exist, the UPDATE affects nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("UPDATE CheckSumTabela")
        sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ManifestacaoNfe)")
        sSQL.AppendLine("WHERE  Nm_Tabela = 'ManifestacaoNfe'")

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 12 rows against a stored
    ''' 10 gives 2, and 0 means the count matches the last call to
    ''' _selectUpDateCheckSumDeTabelaPAFSQL. If no CheckSumTabela row exists, the subquery is NULL,
    ''' so the difference is NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sSQL.AppendLine("                             FROM   CheckSumTabela")
        sSQL.AppendLine("                            WHERE  Nm_Tabela = 'ManifestacaoNfe') As Qt_DiferencaCheckSum")
        sSQL.AppendLine("FROM   ManifestacaoNfe")

        Return sSQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts the freshly computed checksum from the stored No_ChecksumPAF for one record. A
    ''' result of 0 means the listed columns hash the same as when
    ''' _selectUpDateCheckSumDeRegistroPAFSQL last ran, and a nonzero result means at least one of
    ''' them changed. If no row matches the key, the query returns no row at all.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sSQL As New StringBuilder

        sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_CNPJEmitente")
        sSQL.AppendLine("      ,Dt_Emissao")
        sSQL.AppendLine("      ,Ic_LancadoEmNotaEntrada")
        sSQL.AppendLine("      ,Ic_Sincronizado")
        sSQL.AppendLine("      ,Nm_EmitenteNfe")
        sSQL.AppendLine("      ,No_SituacaoManifestacao")
        sSQL.AppendLine("      ,No_SituacaoNfe")
        sSQL.AppendLine("      ,Vl_Nfe)")
        sSQL.AppendLine("FROM   ManifestacaoNfe")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Ds_ChaveNfe = @Ds_ChaveNfe")

        Return sSQL.ToString
    End Function

#End Region

    Friend Shared Function _atualizarUltimoNSUEmpresaUsuariaSQL(CdPessoaUsuaria As Integer, NoNSU As Integer) As String

        Dim stbSQL As New StringBuilder

        stbSQL.AppendLine("UpDate EmpresaUsuaria")
        stbSQL.AppendLine("Set    No_UltimoNsuDeNfe =@NoNSU")
        stbSQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return stbSQL.ToString

    End Function

End Class
