' Builds SQL Server command text for the Sangria table and the tables it joins with. Each shared
' function returns one statement or batch as a string and takes no connection. Where a statement
' needs values, it names them as @ parameters that the caller must bind under exactly those names.
' The filtered selects use names without underscores, such as @CdSangria, while the insert, update
' and delete use names with them, such as @Cd_Sangria. Several batches also change data: the
' identifier query advances a counter, the conference query fills null conference values, and the
' totals query creates and drops a temporary table.
Imports System.Text

''' <summary>
''' Holds no fields, so each call starts from a new StringBuilder and returns text that does not
''' depend on any earlier call.
''' </summary>
Friend Class SangriaDALSQL

    ''' <summary>
    ''' Returns a two-statement batch. The first statement reads the next Cd_Sangria code and the
    ''' second advances the counter row it came from, so one execution both returns a code and
    ''' reserves it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim Sql As New StringBuilder

        ' Joins the counter to Parametro.No_BD, left-padded with zeros to two characters, and
        ' converts the result to an integer. For example, No_Sequencial 157 and No_BD 3 give "157"
        ' + "0" + "3" = "15703", which becomes 15703.
        Sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + " & " Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        Sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Sangria'")
        ' Runs after the SELECT, so the caller receives the value as it stood before the
        ' increment. The next execution then reads a counter one higher.
        Sql.AppendLine("UPDATE SequenciadorGeral ")
        Sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        Sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Sangria'")

        Return Sql.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0,
                                               Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdSangria As Integer = 0,
                                               Optional ByVal CdTipoRecebimento As Byte = 0,
                                               Optional ByVal CdTipoSangria As Integer = 0,
                                               Optional ByVal DtEmissaoInicial As Date = Nothing,
                                               Optional ByVal DtEmissaoFinal As Date = Nothing,
                                               Optional ByVal NoAcertoAbastecimento As Integer = 0,
                                               Optional ByVal NoColetaDeSangria As Integer = 0,
                                               Optional ByVal NoCoo As Integer = 0,
                                               Optional ByVal NoIdentificacao As Integer = 0,
                                               Optional ByVal NoImpressora As Byte = 0,
                                               Optional ByVal NoLancamentoCaixaGeral As Integer = 0) As String

        Dim Sql As New StringBuilder
        ' Starts as False. It becomes True after the first condition writes WHERE, so each later
        ' condition is joined with And instead of opening a second WHERE.
        Dim Where As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       Sangria.Cd_Caixa,")
        Sql.AppendLine("       Sangria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       Sangria.Cd_Sangria,")
        Sql.AppendLine("       Sangria.Cd_TipoRecebimento,")
        Sql.AppendLine("       Sangria.Cd_TipoSangria,")
        Sql.AppendLine("       Sangria.Dt_Emissao,")
        Sql.AppendLine("       Sangria.Ic_Sincronizado,")
        Sql.AppendLine("       Sangria.No_AcertoAbastecimento,")
        Sql.AppendLine("       Sangria.No_Atualizacao,")
        Sql.AppendLine("       Sangria.No_BDFezAtualizacao,")
        Sql.AppendLine("       Sangria.No_ColetaDeSangria,")
        Sql.AppendLine("       Sangria.No_Coo,")
        Sql.AppendLine("       Sangria.No_Identificacao,")
        Sql.AppendLine("       Sangria.No_Impressora,")
        Sql.AppendLine("       Sangria.No_LancamentoCaixaGeral,")
        Sql.AppendLine("       Sangria.Vl_ConferenciaDeSangria,")
        Sql.AppendLine("       Sangria.Vl_Sangria,")
        Sql.AppendLine("       Sangria.Cd_CaixaOrigem,")
        Sql.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        ' Style 103 formats the date part as dd/mm/yyyy. The opening time is then appended after a
        ' space to form one display string.
        Sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,103) As Ds_Abertura,")
        Sql.AppendLine("       Caixa.No_Sequencial,")
        ' With *, the checksum covers every column of the joined rows. _obterNoCheckSumSQLSelect
        ' uses the same FROM and joins, so for the same unchanged row both queries return the same
        ' number.
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   Sangria")
        ' These are inner joins, so a Sangria row with no matching TipoRecebimento or Caixa for
        ' the same Cd_PessoaUsuaria is left out of the result.
        Sql.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        Sql.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And Caixa.Cd_Caixa = Sangria.Cd_Caixa")

        ' For an Integer, Nothing means 0. A filter on the value 0 therefore cannot be requested;
        ' passing 0 simply leaves Cd_Caixa unfiltered. The same rule applies to each numeric
        ' argument below.
        If Not CdCaixa = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_Caixa=@CdCaixa")
        End If

        If Not CdPessoaUsuaria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_Sangria=@CdSangria")
        End If

        ' Byte arguments follow the same rule: 0 means no filter.
        If Not CdTipoRecebimento = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_TipoRecebimento=@CdTipoRecebimento")
        End If

        If Not CdTipoSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_TipoSangria=@CdTipoSangria")
        End If

        ' The date condition is added only when both bounds are set, meaning both differ from
        ' Date's default of 1 January year 1. A single bound on its own is ignored.
        If Not DtEmissaoInicial = Nothing And Not DtEmissaoFinal = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            ' BETWEEN includes both ends. A row stamped exactly at @DtEmissaoFinal is still
            ' returned.
            Sql.AppendLine("Sangria.Dt_Emissao Between @DtEmissaoInicial AND @DtEmissaoFinal")
        End If

        If Not NoAcertoAbastecimento = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_AcertoAbastecimento=@NoAcertoAbastecimento")
        End If

        If Not NoColetaDeSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        If Not NoCoo = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_Coo=@NoCoo")
        End If

        If Not NoIdentificacao = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_Identificacao=@NoIdentificacao")
        End If

        If Not NoImpressora = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_Impressora=@NoImpressora")
        End If

        If Not NoLancamentoCaixaGeral = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Reads one Sangria row by its key pair, with the same columns and joins as
    ''' _consultarSQLSelect. The ByRef arguments are only tested, never assigned. When both are 0
    ''' there is no WHERE, and all joined rows come back.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef CdSangria As Integer) As String

        Dim Sql As New StringBuilder
        Dim Where As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       Sangria.Cd_Caixa,")
        Sql.AppendLine("       Sangria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       Sangria.Cd_Sangria,")
        Sql.AppendLine("       Sangria.Cd_TipoRecebimento,")
        Sql.AppendLine("       Sangria.Cd_TipoSangria,")
        Sql.AppendLine("       Sangria.Dt_Emissao,")
        Sql.AppendLine("       Sangria.Ic_Sincronizado,")
        Sql.AppendLine("       Sangria.No_AcertoAbastecimento,")
        Sql.AppendLine("       Sangria.No_Atualizacao,")
        Sql.AppendLine("       Sangria.No_BDFezAtualizacao,")
        Sql.AppendLine("       Sangria.No_ColetaDeSangria,")
        Sql.AppendLine("       Sangria.No_Coo,")
        Sql.AppendLine("       Sangria.No_Identificacao,")
        Sql.AppendLine("       Sangria.No_Impressora,")
        Sql.AppendLine("       Sangria.No_LancamentoCaixaGeral,")
        Sql.AppendLine("       Sangria.Vl_ConferenciaDeSangria,")
        Sql.AppendLine("       Sangria.Vl_Sangria,")
        Sql.AppendLine("       Sangria.Cd_CaixaOrigem,")
        Sql.AppendLine("       TipoRecebimento.Nm_TipoRecebimento,")
        Sql.AppendLine("       Convert(Varchar,Caixa.Dt_Abertura,103) + ' ' + Convert(Varchar,Caixa.Hr_Abertura,103) As Ds_Abertura,")
        Sql.AppendLine("       Caixa.No_Sequencial,")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   Sangria")
        Sql.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        Sql.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                       And Caixa.Cd_Caixa = Sangria.Cd_Caixa")

        ' Each key adds its condition only when nonzero. Passing just one key returns every row
        ' that matches that key alone.
        If Not CdPessoaUsuaria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_Sangria=@CdSangria")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same key filtering as _obterSQLSelect but reads Sangria alone, with no joins and no
    ''' checksum. A row is therefore found even when it has no matching TipoRecebimento or Caixa.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef CdSangria As Integer) As String

        Dim Sql As New StringBuilder
        Dim Where As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       Sangria.Cd_Caixa,")
        Sql.AppendLine("       Sangria.Cd_PessoaUsuaria,")
        Sql.AppendLine("       Sangria.Cd_Sangria,")
        Sql.AppendLine("       Sangria.Cd_TipoRecebimento,")
        Sql.AppendLine("       Sangria.Cd_TipoSangria,")
        Sql.AppendLine("       Sangria.Dt_Emissao,")
        Sql.AppendLine("       Sangria.Ic_Sincronizado,")
        Sql.AppendLine("       Sangria.No_AcertoAbastecimento,")
        Sql.AppendLine("       Sangria.No_Atualizacao,")
        Sql.AppendLine("       Sangria.No_BDFezAtualizacao,")
        Sql.AppendLine("       Sangria.No_ColetaDeSangria,")
        Sql.AppendLine("       Sangria.No_Coo,")
        Sql.AppendLine("       Sangria.No_Identificacao,")
        Sql.AppendLine("       Sangria.No_Impressora,")
        Sql.AppendLine("       Sangria.No_LancamentoCaixaGeral,")
        Sql.AppendLine("       Sangria.Vl_ConferenciaDeSangria,")
        Sql.AppendLine("       Sangria.Vl_Sangria,")
        Sql.AppendLine("       Sangria.Cd_CaixaOrigem")
        Sql.AppendLine("FROM   Sangria")

        If Not CdPessoaUsuaria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_Sangria=@CdSangria")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum for the key pair, computed over the same joins as the full
    ''' selects, so it can be compared with the No_CheckSum column they return.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef CdSangria As Integer) As String

        Dim Sql As New StringBuilder
        Dim Where As Boolean

        Sql.AppendLine("SELECT ")
        Sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        Sql.AppendLine("FROM   Sangria")
        Sql.AppendLine("       INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                                 And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        Sql.AppendLine("       INNER JOIN Caixa On Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                       And Caixa.Cd_Caixa = Sangria.Cd_Caixa")

        If Not CdPessoaUsuaria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If Not CdSangria = Nothing Then
            If Not Where Then
                Sql.AppendLine("WHERE    ")
                Where = True
            Else
                Sql.AppendLine("         And ")
            End If
            Sql.AppendLine("Sangria.Cd_Sangria=@CdSangria")
        End If

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Writes the Sangria columns, including the key pair Cd_PessoaUsuaria and Cd_Sangria.
    ''' No_Atualizacao is returned by the selects but is not written here. The parameter names carry
    ''' underscores, matching the column names.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("INSERT INTO Sangria")
        Sql.AppendLine("           (Cd_Caixa")
        Sql.AppendLine("           ,Cd_PessoaUsuaria")
        Sql.AppendLine("           ,Cd_Sangria")
        Sql.AppendLine("           ,Cd_TipoRecebimento")
        Sql.AppendLine("           ,Cd_TipoSangria")
        Sql.AppendLine("           ,Dt_Emissao")
        Sql.AppendLine("           ,Ic_Sincronizado")
        Sql.AppendLine("           ,No_AcertoAbastecimento")
        Sql.AppendLine("           ,No_BDFezAtualizacao")
        Sql.AppendLine("           ,No_ColetaDeSangria")
        Sql.AppendLine("           ,No_Coo")
        Sql.AppendLine("           ,No_Identificacao")
        Sql.AppendLine("           ,No_Impressora")
        Sql.AppendLine("           ,No_LancamentoCaixaGeral")
        Sql.AppendLine("           ,Vl_ConferenciaDeSangria")
        Sql.AppendLine("           ,Vl_Sangria")
        Sql.AppendLine("           ,Cd_CaixaOrigem)")
        Sql.AppendLine("VALUES")
        Sql.AppendLine("           (@Cd_Caixa")
        Sql.AppendLine("           ,@Cd_PessoaUsuaria")
        Sql.AppendLine("           ,@Cd_Sangria")
        Sql.AppendLine("           ,@Cd_TipoRecebimento")
        Sql.AppendLine("           ,@Cd_TipoSangria")
        Sql.AppendLine("           ,@Dt_Emissao")
        Sql.AppendLine("           ,@Ic_Sincronizado")
        Sql.AppendLine("           ,@No_AcertoAbastecimento")
        Sql.AppendLine("           ,@No_BDFezAtualizacao")
        Sql.AppendLine("           ,@No_ColetaDeSangria")
        Sql.AppendLine("           ,@No_Coo")
        Sql.AppendLine("           ,@No_Identificacao")
        Sql.AppendLine("           ,@No_Impressora")
        Sql.AppendLine("           ,@No_LancamentoCaixaGeral")
        Sql.AppendLine("           ,@Vl_ConferenciaDeSangria")
        Sql.AppendLine("           ,@Vl_Sangria")
        Sql.AppendLine("           ,@Cd_CaixaOrigem)")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Rewrites every non-key column of one row. The caller must bind all of them, because a
    ''' missing parameter cannot leave a column unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("Update Sangria")
        Sql.AppendLine("SET     Cd_Caixa = @Cd_Caixa")
        Sql.AppendLine("       ,Cd_TipoRecebimento = @Cd_TipoRecebimento")
        Sql.AppendLine("       ,Cd_TipoSangria = @Cd_TipoSangria")
        Sql.AppendLine("       ,Dt_Emissao = @Dt_Emissao")
        Sql.AppendLine("       ,Ic_Sincronizado = @Ic_Sincronizado")
        Sql.AppendLine("       ,No_AcertoAbastecimento = @No_AcertoAbastecimento")
        Sql.AppendLine("       ,No_BDFezAtualizacao = @No_BDFezAtualizacao")
        Sql.AppendLine("       ,No_ColetaDeSangria = @No_ColetaDeSangria")
        Sql.AppendLine("       ,No_Coo = @No_Coo")
        Sql.AppendLine("       ,No_Identificacao = @No_Identificacao")
        Sql.AppendLine("       ,No_Impressora = @No_Impressora")
        Sql.AppendLine("       ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        Sql.AppendLine("       ,Vl_ConferenciaDeSangria = @Vl_ConferenciaDeSangria")
        Sql.AppendLine("       ,Vl_Sangria = @Vl_Sangria")
        Sql.AppendLine("       ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        ' The key columns appear only in the WHERE clause, so this statement cannot change a row's
        ' Cd_PessoaUsuaria or Cd_Sangria.
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Sangria = @Cd_Sangria")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Removes at most the rows that match both key parameters. Both must be bound, since neither
    ''' is optional here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("DELETE ")
        Sql.AppendLine("FROM   Sangria")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Sql.AppendLine("       And Cd_Sangria = @Cd_Sangria")

        Return Sql.ToString
    End Function

    Friend Shared Function _obterValorTotalSagriaDoCaixaSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim Sql As New StringBuilder

        ' SUM over no rows gives NULL. IsNull turns that into 0, so a till with no Sangria rows
        ' reports a total of 0.
        Sql.AppendLine("Select IsNull(Sum(Vl_Sangria),0) As VlTotal_Sangria")
        Sql.AppendLine("From   Sangria")
        Sql.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("And    Cd_Caixa = @CdCaixa")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Lists, for one user and till, the Sangria rows and the SangriaNaoRegistrada rows as one
    ''' result set with a shared column layout. A caller tells them apart by which of Cd_Sangria and
    ''' No_SangriaNaoRegistrada is NULL.
    ''' </summary>
    Friend Shared Function _sangriaAgrupadoTipoRecebimentoSQL() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT   Sangria.Cd_PessoaUsuaria,")
        Sql.AppendLine("         Sangria.No_Impressora,")
        Sql.AppendLine("         Sangria.Dt_Emissao,")
        Sql.AppendLine("         Sangria.Cd_Sangria,")
        Sql.AppendLine("         Null As No_SangriaNaoRegistrada,")
        Sql.AppendLine("         Sangria.Cd_TipoRecebimento,")
        Sql.AppendLine("         Sangria.Cd_TipoSangria,")
        Sql.AppendLine("         Sangria.No_ColetaDeSangria,")
        Sql.AppendLine("         Sangria.No_AcertoAbastecimento,")
        Sql.AppendLine("         Sangria.No_LancamentoCaixaGeral,")
        Sql.AppendLine("         Sangria.Cd_CaixaOrigem,")
        Sql.AppendLine("         Sangria.No_Coo,")
        Sql.AppendLine("		 TipoSangria.Nm_TipoSangria,")
        Sql.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        Sql.AppendLine("         Sangria.Cd_Caixa,")
        Sql.AppendLine("         Sangria.Vl_Sangria,")
        ' When no conference value has been stored, the row's own Vl_Sangria is shown in its
        ' place.
        Sql.AppendLine("         Isnull(Sangria.Vl_ConferenciaDeSangria,Sangria.Vl_Sangria) As Vl_ConferenciaDeSangria,")
        Sql.AppendLine("         Sangria.No_Identificacao,")
        Sql.AppendLine("         ColetaDeSangria.No_ColetaDeSangria")
        Sql.AppendLine("FROM     Sangria")
        Sql.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And TipoRecebimento.Cd_TipoRecebimento = sangria.Cd_TipoRecebimento")
        ' These are left joins, so rows with no collection or no TipoSangria still appear, with
        ' those joined columns set to NULL.
        Sql.AppendLine("         LEFT JOIN  ColetaDeSangria ON ColetaDeSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And ColetaDeSangria.No_ColetaDeSangria = Sangria.No_ColetaDeSangria")
        Sql.AppendLine("		 LEFT JOIN  TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        Sql.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria= @CdPessoaUsuaria")
        Sql.AppendLine("         AND sangria.Cd_Caixa = @CdCaixa")
        Sql.AppendLine("")
        ' UNION ALL keeps duplicates and takes its column names from the first SELECT. Both
        ' branches must keep the same 19 columns in the same order, and adding a column to one
        ' branch requires adding it to the other.
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT   SangriaNaoRegistrada.Cd_PessoaUsuaria,")
        ' The constants are converted to tinyint and money so that their types line up with the
        ' Sangria columns in the same positions.
        Sql.AppendLine("         Convert(tinyint,0) As No_Impressora,")
        Sql.AppendLine("         SangriaNaoRegistrada.Dt_Emissao,")
        Sql.AppendLine("         Null As Cd_Sangria,")
        Sql.AppendLine("         SangriaNaoRegistrada.No_SangriaNaoRegistrada,")
        Sql.AppendLine("         SangriaNaoRegistrada.Cd_TipoRecebimento,")
        Sql.AppendLine("         SangriaNaoRegistrada.Cd_TipoSangria,")
        Sql.AppendLine("         SangriaNaoRegistrada.No_ColetaDeSangria,")
        Sql.AppendLine("         Null As No_AcertoAbastecimento,")
        Sql.AppendLine("         SangriaNaoRegistrada.No_LancamentoCaixaGeral,")
        Sql.AppendLine("         SangriaNaoRegistrada.Cd_CaixaOrigem,")
        Sql.AppendLine("         0 As No_Coo,")
        Sql.AppendLine("		 TipoSangria.Nm_TipoSangria,")
        Sql.AppendLine("         TipoRecebimento.Nm_TipoRecebimento,")
        Sql.AppendLine("		 SangriaNaoRegistrada.Cd_Caixa,")
        Sql.AppendLine("         Convert(Money,0) As Vl_Sangria,")
        ' Unregistered rows have no recorded amount, so 0 fills Vl_Sangria, and their own
        ' Vl_Sangria appears only as the conference value.
        Sql.AppendLine("         SangriaNaoRegistrada.Vl_Sangria As Vl_ConferenciaDeSangria,")
        Sql.AppendLine("         SangriaNaoRegistrada.No_Identificacao,")
        Sql.AppendLine("         ColetaDeSangria.No_ColetaDeSangria")
        Sql.AppendLine("FROM     SangriaNaoRegistrada")
        Sql.AppendLine("         INNER JOIN TipoRecebimento On TipoRecebimento.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = SangriaNaoRegistrada.Cd_TipoRecebimento")
        Sql.AppendLine("         LEFT JOIN  ColetaDeSangria ON ColetaDeSangria.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And ColetaDeSangria.No_ColetaDeSangria = SangriaNaoRegistrada.No_ColetaDeSangria")
        Sql.AppendLine("		 LEFT JOIN  TipoSangria ON TipoSangria.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("		            And TipoSangria.Cd_TipoSangria = SangriaNaoRegistrada.Cd_TipoSangria")
        Sql.AppendLine("WHERE    SangriaNaoRegistrada.Cd_PessoaUsuaria= @CdPessoaUsuaria")
        Sql.AppendLine("         AND SangriaNaoRegistrada.Cd_Caixa = @CdCaixa")
        ' Sorts by column positions 7 and 3, which are Cd_TipoSangria and then Dt_Emissao.
        ' Reordering the select list changes the sort.
        Sql.AppendLine("ORDER BY 7,3")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Lists one user's Sangria rows for one collection number and one TipoSangria, restricted to
    ''' Cd_TipoRecebimento 5. The row also carries the till opening date and the Pessoa name found
    ''' through Caixa.Cd_Funcionario.
    ''' </summary>
    Friend Shared Function _consultarColetaSangriaSQL() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("SELECT   Sangria.Cd_Sangria,")
        Sql.AppendLine("         Sangria.Cd_TipoSangria,")
        Sql.AppendLine("         TipoSangria.Nm_TipoSangria,")
        Sql.AppendLine("         IsNull(Sangria.No_Impressora,0) As No_Impressora,")
        Sql.AppendLine("         Sangria.No_Coo,")
        Sql.AppendLine("         Sangria.Dt_Emissao,")
        Sql.AppendLine("         Upper(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
        Sql.AppendLine("         IsNull(Sangria.No_Identificacao,0) As No_Identificacao,")
        Sql.AppendLine("          Convert(Varchar, Caixa.Dt_Abertura, 103) Ds_Abertura,")
        Sql.AppendLine("         Caixa.Cd_Caixa,")
        Sql.AppendLine("         Pessoa.Nm_Pessoa,")
        Sql.AppendLine("         Sangria.Vl_Sangria")
        Sql.AppendLine("FROM     Sangria")
        Sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        Sql.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Caixa.Cd_Caixa = Sangria.Cd_Caixa")
        Sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        ' This is an inner join, so rows whose TipoSangria does not exist for the same user are
        ' excluded.
        Sql.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        Sql.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' A NULL collection number is compared as 0. Passing 0 therefore selects the rows that
        ' have no collection yet, together with any stored as 0.
        Sql.AppendLine("         And IsNull(Sangria.No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("         And TipoSangria.Cd_TipoSangria = @CdTipoSangria")
        Sql.AppendLine("         And Sangria.Cd_TipoRecebimento = 5")
        ' Column positions 6, 7, 5 and 4 sort by Dt_Emissao, then receipt-type name, then No_Coo,
        ' then No_Impressora.
        Sql.AppendLine("ORDER BY 6,7,5,4")

        Return Sql.ToString
    End Function

    Friend Shared Function _consultarConferenciaDeColetaDeSangriaSQL() As String
        Dim Sql As New StringBuilder

        ' This UPDATE runs before the SELECT and is limited to the user and collection given by
        ' the parameters. Each such withdrawal whose conference value is null gets its own amount copied in.
        ' Running this command changes data; it does not only read it.
        Sql.AppendLine("Update Sangria")
        Sql.AppendLine("Set    Vl_ConferenciaDeSangria = Vl_Sangria")
        ' Unlike the SELECT that follows, this UPDATE does not filter on Cd_TipoRecebimento, so it
        ' also fills rows of other receipt types in the same collection.
        Sql.AppendLine("WHERE  Vl_ConferenciaDeSangria Is Null")
        Sql.AppendLine("       And Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And IsNull(No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("")
        ' Because the UPDATE ran first, every Sangria row returned here whose conference value was
        ' NULL now carries its Vl_Sangria in Vl_ConferenciaDeSangria.
        Sql.AppendLine("SELECT   IsNull(Sangria.No_Impressora,0) As No_Impressora,")
        Sql.AppendLine("         Sangria.No_Coo,")
        Sql.AppendLine("         Sangria.Cd_Sangria,")
        Sql.AppendLine("         Sangria.Dt_Emissao,")
        Sql.AppendLine("         Upper(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
        Sql.AppendLine("         IsNull(Sangria.No_Identificacao,0) As No_Identificacao,")
        Sql.AppendLine("          Convert(Varchar, Caixa.Dt_Abertura, 103) Ds_Abertura,")
        Sql.AppendLine("         Caixa.Cd_Caixa,")
        Sql.AppendLine("         Pessoa.Nm_Pessoa,")
        Sql.AppendLine("         Sangria.Vl_Sangria,")
        Sql.AppendLine("         Sangria.Vl_ConferenciaDeSangria,")
        ' Sangria rows carry 0 in this column, and unregistered rows carry their own number. This
        ' lets the caller tell which table a row came from.
        Sql.AppendLine("         0 As No_SangriaNaoRegistrada,")
        Sql.AppendLine("         TipoSangria.Cd_TipoSangria,")
        Sql.AppendLine("         TipoSangria.Nm_TipoSangria")
        Sql.AppendLine("FROM     Sangria")
        Sql.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoSangria.Cd_TipoSangria = Sangria.Cd_TipoSangria")
        Sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = Sangria.Cd_TipoRecebimento")
        Sql.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Sangria.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Caixa.Cd_Caixa = Sangria.Cd_Caixa")
        Sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Sql.AppendLine("WHERE    Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And IsNull(Sangria.No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("         And Sangria.Cd_TipoRecebimento = 5")
        Sql.AppendLine("")
        Sql.AppendLine("UNION ALL")
        Sql.AppendLine("")
        Sql.AppendLine("SELECT   0 As No_Impressora,")
        Sql.AppendLine("         0 As No_Coo,")
        ' The unregistered row's number fills the Cd_Sangria position, so for these rows that
        ' column is not a Sangria key.
        Sql.AppendLine("         SangriaNaoRegistrada.No_SangriaNaoRegistrada As Cd_Sangria,")
        Sql.AppendLine("         SangriaNaoRegistrada.Dt_Emissao,")
        Sql.AppendLine("         Upper(TipoRecebimento.Nm_TipoRecebimento) As Nm_TipoRecebimento,")
        Sql.AppendLine("         IsNull(SangriaNaoRegistrada.No_Identificacao,0) As No_Identificacao,")
        Sql.AppendLine("         Convert(Varchar, Caixa.Dt_Abertura, 103) Ds_Abertura,")
        Sql.AppendLine("         Caixa.Cd_Caixa,")
        Sql.AppendLine("         Pessoa.Nm_Pessoa,")
        ' Unregistered rows contribute only a conference amount, so their Vl_Sangria is shown as
        ' 0.
        Sql.AppendLine("         0 As Vl_Sangria,")
        Sql.AppendLine("         SangriaNaoRegistrada.Vl_Sangria As Vl_ConferenciaDeSangria,")
        Sql.AppendLine("         No_SangriaNaoRegistrada,")
        Sql.AppendLine("         TipoSangria.Cd_TipoSangria,")
        Sql.AppendLine("         TipoSangria.Nm_TipoSangria")
        Sql.AppendLine("FROM     SangriaNaoRegistrada")
        Sql.AppendLine("         INNER JOIN TipoSangria ON TipoSangria.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoSangria.Cd_TipoSangria = SangriaNaoRegistrada.Cd_TipoSangria")
        Sql.AppendLine("         INNER JOIN TipoRecebimento ON TipoRecebimento.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And TipoRecebimento.Cd_TipoRecebimento = SangriaNaoRegistrada.Cd_TipoRecebimento")
        Sql.AppendLine("         INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = SangriaNaoRegistrada.Cd_PessoaUsuaria")
        Sql.AppendLine("                    And Caixa.Cd_Caixa = SangriaNaoRegistrada.Cd_Caixa")
        Sql.AppendLine("         INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = Caixa.Cd_Funcionario")
        Sql.AppendLine("WHERE    SangriaNaoRegistrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("         And IsNull(SangriaNaoRegistrada.No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("         And SangriaNaoRegistrada.Cd_TipoRecebimento = 5")
        Sql.AppendLine("")
        ' Column positions 4, 5, 3 and 2 sort by Dt_Emissao, then receipt-type name, then
        ' Cd_Sangria, then No_Coo.
        Sql.AppendLine("ORDER BY 4,5,3,2")

        Return Sql.ToString
    End Function

    ''' <summary>
    ''' Returns one row with two totals for one user's collection at Cd_TipoRecebimento 5.
    ''' SomaDeVl_Sangria counts Sangria amounts only. SomaDeVl_ConferenciaDeSangria adds the Sangria
    ''' conference values to the SangriaNaoRegistrada amounts.
    ''' </summary>
    Friend Shared Function _consultarSomaDaColetaSQL() As String
        Dim Sql As New StringBuilder

        ' Drops any #TodasSangrias left in the session, so the CREATE below does not fail on a
        ' name that is already in use.
        Sql.AppendLine("IF object_id('tempdb..#TodasSangrias') IS NOT NULL")
        Sql.AppendLine("DROP TABLE #TodasSangrias")
        Sql.AppendLine("")
        Sql.AppendLine("CREATE TABLE #TodasSangrias(")
        Sql.AppendLine("    Vl_Sangria money NOT NULL,")
        Sql.AppendLine("    Vl_ConferenciaDeSangria money NOT NULL)")
        Sql.AppendLine("")
        Sql.AppendLine("DELETE FROM #TodasSangrias")
        Sql.AppendLine("")
        Sql.AppendLine("INSERT INTO #TodasSangrias")
        ' SUM skips NULL conference values instead of replacing them with Vl_Sangria. Running
        ' _consultarConferenciaDeColetaDeSangriaSQL first fills those values so that they are
        ' counted. IsNull turns an empty sum into 0, which the NOT NULL columns require.
        Sql.AppendLine("SELECT IsNull(SUM(Vl_Sangria),0) As Vl_Sangria,")
        Sql.AppendLine("       IsNull(SUM(Vl_ConferenciaDeSangria),0) As Vl_ConferenciaDeSangria")
        Sql.AppendLine("FROM   Sangria")
        Sql.AppendLine("WHERE  Sangria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And IsNull(Sangria.No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("       And Sangria.Cd_TipoRecebimento = 5")
        Sql.AppendLine("")
        ' Adds a second row in which unregistered amounts count only toward the conference total.
        ' Its Vl_Sangria is 0.
        Sql.AppendLine("INSERT INTO #TodasSangrias")
        Sql.AppendLine("SELECT 0 Vl_Sangria,")
        Sql.AppendLine("       IsNull(SUM(Vl_Sangria),0) As Vl_ConferenciaDeSangria")
        Sql.AppendLine("FROM   SangriaNaoRegistrada")
        Sql.AppendLine("WHERE  SangriaNaoRegistrada.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And IsNull(SangriaNaoRegistrada.No_ColetaDeSangria,0) = @NoColetaDeSangria")
        Sql.AppendLine("       And SangriaNaoRegistrada.Cd_TipoRecebimento = 5")
        Sql.AppendLine("")
        ' Adds the two staged rows together. For example, Sangria amounts 100 and 50 with
        ' conference values 100 and 40, plus an unregistered 30, give rows (150, 140) and (0, 30),
        ' and the result is (150, 170).
        Sql.AppendLine("SELECT IsNull(SUM(Vl_Sangria),0) As SomaDeVl_Sangria,")
        Sql.AppendLine("       IsNull(SUM(Vl_ConferenciaDeSangria),0) As SomaDeVl_ConferenciaDeSangria")
        Sql.AppendLine("FROM   #TodasSangrias")
        Sql.AppendLine("")
        ' Drops the temporary table at the end of the batch so the next run starts without it.
        Sql.AppendLine("IF object_id('tempdb..#TodasSangrias') IS NOT NULL")
        Sql.AppendLine("DROP TABLE #TodasSangrias")

        Return Sql.ToString
    End Function

    Friend Shared Function _ajustarSangriaSQL() As String
        Dim Sql As New StringBuilder

        Sql.AppendLine("Update Sangria")
        Sql.AppendLine("Set    Vl_ConferenciaDeSangria = @VlConferenciaDeSangria")
        Sql.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        Sql.AppendLine("       And Cd_Sangria = @CdSangria")
        Sql.AppendLine("")

        Return Sql.ToString
    End Function

End Class
