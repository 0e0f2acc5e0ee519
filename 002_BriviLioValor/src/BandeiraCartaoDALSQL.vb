' Builds the SQL text that the card-flag data layer runs against BandeiraCartao and its related
' tables. Every method is Shared, touches no database and only returns a string with named
' parameters for the caller to bind. The query builders append one WHERE condition per non-zero
' argument. The write and per-row checksum builders key rows by Cd_BandeiraCartao plus
' Cd_PessoaUsuaria, and the checksum builders store values that their validate counterparts later
' compare. Select, lancamento and extrato statements name parameters without underscores
' (@CdBandeiraCartao), while insert, update, delete and per-row checksum statements use
' underscores (@Cd_BandeiraCartao), so the caller must bind the names of the method it used.
Imports System.Text
Imports System.Data.SqlClient

Friend Class BandeiraCartaoDALSQL
#Region" Consulta "

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT reads the current sequence for Cd_BandeiraCartao
    ''' and appends the digits of Parametro.No_BD, then the UPDATE advances the sequence, so the
    ''' caller receives the value from before the increment. Example: No_Sequencial 41 and No_BD 7
    ''' give the text '41'+'7', which converts to 417, and the next call yields 427. The
    ''' concatenated digits must fit a SQL integer for the Convert to succeed, and the comma join
    ''' returns one row per Parametro row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        lcStrBuilder.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        lcStrBuilder.AppendLine("WHERE  Nm_Atributo = 'Cd_BandeiraCartao'")
        lcStrBuilder.AppendLine("UPDATE SequenciadorGeral ")
        lcStrBuilder.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        lcStrBuilder.AppendLine("WHERE  Nm_Atributo = 'Cd_BandeiraCartao'")

        Return lcStrBuilder.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBandeiraCartao As Int32 = 0, _
                                               Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                                               Optional ByVal NmBandeiraCartao As String = "", _
                                               Optional ByVal NoTipoBandeiraCartao As Int32 = 0, _
                                               Optional ByVal CdAdministradoraCartao As Int32 = 0) As String

        Dim lcStrBuilder As New StringBuilder
        ' Set after the first condition is written, so later conditions are prefixed with And
        ' instead of a second WHERE.
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_AdministradoraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ConPag,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ContaGerencialAFaturar,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_PessoaUsuaria,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Ic_Sincronizado,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Tx_Administracao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraNfe,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_BandeiraNaConciliadoraCartao,")
        ' Maps type 1 to DEBITO and 2 to CREDITO; any other value yields NULL.
        lcStrBuilder.AppendLine("       Case BandeiraCartao.No_TipoBandeiraCartao When 1 Then 'DEBITO' When 2 Then 'CREDITO' End As Ds_TipoBandeiraCartao,")
        lcStrBuilder.AppendLine("       Pessoa.Nm_Pessoa,")
        lcStrBuilder.AppendLine("       Pessoa.Nm_Fantasia,")
        ' Checksum over every column of the joined row, administrator columns included, so it
        ' changes when either the flag or its Pessoa row changes.
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")
        ' The inner join drops flags whose Cd_AdministradoraCartao has no matching Pessoa row.
        lcStrBuilder.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")

        If CdBandeiraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' Only the column is upper-cased, so the caller must pass an upper-case pattern with its
        ' own wildcards for the Like to match regardless of case.
        If NmBandeiraCartao.Trim <> "" Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("Upper(BandeiraCartao.Nm_BandeiraCartao) Like @NmBandeiraCartao")
        End If

        If NoTipoBandeiraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.No_TipoBandeiraCartao=@NoTipoBandeiraCartao")
        End If

        If CdAdministradoraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_AdministradoraCartao=@CdAdministradoraCartao")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Returns the same checksum column and join as _consultarSQLSelect, filtered only by the two
    ''' key parts; the arguments are only read, so ByRef changes nothing for the caller.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBandeiraCartao As Int32, _
                                           ByRef CdPessoaUsuaria As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_PessoaUsuaria,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_AdministradoraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ConPag,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ContaGerencialAFaturar,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_PessoaUsuaria,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Ic_Sincronizado,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Tx_Administracao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraNfe,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_BandeiraNaConciliadoraCartao,")
        lcStrBuilder.AppendLine("       Case BandeiraCartao.No_TipoBandeiraCartao When 1 Then 'DEBITO' When 2 Then 'CREDITO' End As Ds_TipoBandeiraCartao,")
        lcStrBuilder.AppendLine("       Pessoa.Nm_Pessoa,")
        lcStrBuilder.AppendLine("       Pessoa.Nm_Fantasia,")
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")
        lcStrBuilder.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")

        ' A zero key adds no condition, so zero in both arguments returns every row.
        If CdBandeiraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Existence probe with no Pessoa join and no checksum, so a flag is found even when its
    ''' administrator has no Pessoa row, unlike the two selects above.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBandeiraCartao As Int32, _
                                           ByRef CdPessoaUsuaria As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_PessoaUsuaria,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_AdministradoraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ConPag,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Cd_ContaGerencialAFaturar,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Ic_Sincronizado,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Nm_BandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraCartao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_Parcelas,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Qt_PrazoRecebimento,")
        lcStrBuilder.AppendLine("       BandeiraCartao.Tx_Administracao,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_TipoBandeiraNfe,")
        lcStrBuilder.AppendLine("       BandeiraCartao.No_BandeiraNaConciliadoraCartao")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")

        If CdBandeiraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same join as the full selects, so it equals the
    ''' No_CheckSum those selects return for the same unchanged row and can be compared with one
    ''' read earlier.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBandeiraCartao As Int32, _
                                               ByRef CdPessoaUsuaria As Int32) As String
        Dim lcStrBuilder As New StringBuilder
        Dim lcWhere As Boolean

        lcStrBuilder.AppendLine("SELECT ")
        lcStrBuilder.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")
        lcStrBuilder.AppendLine("       INNER JOIN Pessoa On Pessoa.Cd_Pessoa = BandeiraCartao.Cd_AdministradoraCartao")

        If CdBandeiraCartao <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_BandeiraCartao=@CdBandeiraCartao")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not lcWhere Then
                lcStrBuilder.AppendLine("WHERE    ")
                lcWhere = True
            Else
                lcStrBuilder.AppendLine("         And ")
            End If
            lcStrBuilder.AppendLine("BandeiraCartao.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        End If

        Return lcStrBuilder.ToString
    End Function

#End Region

#Region" Manipulação "

    ''' <summary>
    ''' Inserts one flag with every column supplied by the caller; the statement generates no key,
    ''' so Cd_BandeiraCartao must be bound like any other value.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("INSERT INTO BandeiraCartao")
        lcStrBuilder.AppendLine("           (Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("           ,Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("           ,Cd_ConPag")
        lcStrBuilder.AppendLine("           ,Cd_ContaGerencialAFaturar")
        lcStrBuilder.AppendLine("           ,Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("           ,Ic_Sincronizado")
        lcStrBuilder.AppendLine("           ,Nm_BandeiraCartao")
        lcStrBuilder.AppendLine("           ,No_TipoBandeiraCartao")
        lcStrBuilder.AppendLine("           ,Qt_Parcelas")
        lcStrBuilder.AppendLine("           ,Qt_PrazoRecebimento")
        lcStrBuilder.AppendLine("           ,Tx_Administracao")
        lcStrBuilder.AppendLine("           ,No_TipoBandeiraNfe")
        lcStrBuilder.AppendLine("           ,No_BandeiraNaConciliadoraCartao)")
        lcStrBuilder.AppendLine("VALUES")
        lcStrBuilder.AppendLine("           (@Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("           ,@Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("           ,@Cd_ConPag")
        lcStrBuilder.AppendLine("           ,@Cd_ContaGerencialAFaturar")
        lcStrBuilder.AppendLine("           ,@Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("           ,@Ic_Sincronizado")
        lcStrBuilder.AppendLine("           ,@Nm_BandeiraCartao")
        lcStrBuilder.AppendLine("           ,@No_TipoBandeiraCartao")
        lcStrBuilder.AppendLine("           ,@Qt_Parcelas")
        lcStrBuilder.AppendLine("           ,@Qt_PrazoRecebimento")
        lcStrBuilder.AppendLine("           ,@Tx_Administracao")
        lcStrBuilder.AppendLine("           ,@No_TipoBandeiraNfe")
        lcStrBuilder.AppendLine("           ,@No_BandeiraNaConciliadoraCartao)")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Rewrites the editable columns of the row matched by Cd_BandeiraCartao and Cd_PessoaUsuaria.
    ''' The key columns and No_BandeiraNaConciliadoraCartao are not in the SET list, so this
    ''' statement leaves them unchanged.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("Update BandeiraCartao")
        lcStrBuilder.AppendLine("SET    Cd_AdministradoraCartao = @Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("      ,Cd_ConPag = @Cd_ConPag")
        lcStrBuilder.AppendLine("      ,Cd_ContaGerencialAFaturar = @Cd_ContaGerencialAFaturar")
        lcStrBuilder.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        lcStrBuilder.AppendLine("      ,Nm_BandeiraCartao = @Nm_BandeiraCartao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraCartao = @No_TipoBandeiraCartao")
        lcStrBuilder.AppendLine("      ,Qt_Parcelas = @Qt_Parcelas")
        lcStrBuilder.AppendLine("      ,Qt_PrazoRecebimento = @Qt_PrazoRecebimento")
        lcStrBuilder.AppendLine("      ,Tx_Administracao = @Tx_Administracao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraNfe = @No_TipoBandeiraNfe")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Deletes by both key parts, so rows sharing the same flag code under another Cd_PessoaUsuaria
    ''' are left untouched.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("DELETE ")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Stores a per-row BINARY_CHECKSUM over the listed columns in No_CheckSumPAF for the row
    ''' matched by both key parts. _selectValidarCheckSumDeRegistroPAFSQL recomputes it over the
    ''' same list, so a column added or removed here must change there too.
    ''' Cd_ContaGerencialAFaturar and No_BandeiraNaConciliadoraCartao are outside the list, so edits
    ''' to them do not alter this checksum.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("Update BandeiraCartao")
        lcStrBuilder.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("      ,Cd_ConPag")
        lcStrBuilder.AppendLine("      ,Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("      ,Ic_Sincronizado")
        lcStrBuilder.AppendLine("      ,Nm_BandeiraCartao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraCartao")
        lcStrBuilder.AppendLine("      ,Qt_Parcelas")
        lcStrBuilder.AppendLine("      ,Qt_PrazoRecebimento")
        lcStrBuilder.AppendLine("      ,Tx_Administracao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraNfe")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' The table-level value is the row count of BandeiraCartao, written to the CheckSumTabela row
    ''' named 'BandeiraCartao'. It has to be rerun after inserts or deletes for the validate query
    ''' below to keep returning zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("UPDATE CheckSumTabela")
        lcStrBuilder.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM BandeiraCartao)")
        lcStrBuilder.AppendLine("WHERE  Nm_Tabela = 'BandeiraCartao'")

        Return lcStrBuilder.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim lcStrBuilder As New StringBuilder

        ' Current count minus stored count; 0 means they agree. With 12 rows and a stored 11, the
        ' result is 1. If CheckSumTabela has no 'BandeiraCartao' row, the subquery is NULL and so
        ' is the result.
        lcStrBuilder.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        lcStrBuilder.AppendLine("                             FROM   CheckSumTabela")
        lcStrBuilder.AppendLine("                             WHERE  Nm_Tabela = 'BandeiraCartao') As Qt_DiferencaCheckSum")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")

        Return lcStrBuilder.ToString
    End Function

    ''' <summary>
    ''' Stored row checksum minus one recomputed over the same column list for the keyed row; 0
    ''' means the listed columns still hold what _selectUpDateCheckSumDeRegistroPAFSQL saw.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("      ,Cd_ConPag")
        lcStrBuilder.AppendLine("      ,Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("      ,Ic_Sincronizado")
        lcStrBuilder.AppendLine("      ,Nm_BandeiraCartao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraCartao")
        lcStrBuilder.AppendLine("      ,Qt_Parcelas")
        lcStrBuilder.AppendLine("      ,Qt_PrazoRecebimento")
        lcStrBuilder.AppendLine("      ,Tx_Administracao")
        lcStrBuilder.AppendLine("      ,No_TipoBandeiraNfe")
        lcStrBuilder.AppendLine("WHERE  Cd_BandeiraCartao = @Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("       And  Cd_PessoaUsuaria = @Cd_PessoaUsuaria ")

        Return lcStrBuilder.ToString
    End Function

    Friend Shared Function _alterarLancamentoBandeiraCartaoSQL() As String
        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("UPDATE LanCCBancaria")
        ' The expected date is the closing date plus the flag's receipt term in days; with a
        ' 30-day term, a closing on day D gives D+30.
        lcStrBuilder.AppendLine("SET    Dt_LanPrevisto = DateAdd(Day,BandeiraCartao.Qt_PrazoRecebimento,FechamentoCartao.Dt_FechamentoCartao),")
        ' The history is the trimmed flag name followed by ' (ADM:' and the trimmed name of the
        ' closing's administrator, because Pessoa is joined on
        ' FechamentoCartao.Cd_AdministradoraCartao and not on the flag's administrator.
        lcStrBuilder.AppendLine("       Ds_Historico = LTrim(RTrim(BandeiraCartao.Nm_BandeiraCartao)) + ' (ADM:' + LTrim(RTrim(Pessoa.Nm_Pessoa)) + ')'")
        lcStrBuilder.AppendLine("FROM   FechamentoCartao")
        lcStrBuilder.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "              And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        lcStrBuilder.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "              And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        lcStrBuilder.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        lcStrBuilder.AppendLine(vbTab & "   INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "              And LanCcBancaria.No_LanCcBancaria = ParcelaFechamentoCartaoBandeira.No_LanCcBancaria")
        lcStrBuilder.AppendLine(vbTab & "   INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "                            AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        lcStrBuilder.AppendLine(vbTab & "   INNER JOIN Pessoa ON Pessoa.Cd_Pessoa = FechamentoCartao.Cd_AdministradoraCartao")
        lcStrBuilder.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lcStrBuilder.AppendLine("       And BandeiraCartao.Cd_BandeiraCartao = @CdBandeiraCartao")
        ' Only entries whose date or history differ are updated, so a rerun with no flag change
        ' updates no rows.
        lcStrBuilder.AppendLine(vbTab & "   And (Dt_LanPrevisto <> DateAdd(Day,BandeiraCartao.Qt_PrazoRecebimento,FechamentoCartao.Dt_FechamentoCartao)")
        lcStrBuilder.AppendLine("            Or Ds_Historico <> LTrim(RTrim(BandeiraCartao.Nm_BandeiraCartao)) + ' (ADM:' + LTrim(RTrim(Pessoa.Nm_Pessoa)) + ')')")
        lcStrBuilder.AppendLine("")
        ' The second statement applies the same closing-date-plus-term rule to the parcel's bank
        ' credit date, again only where the date differs.
        lcStrBuilder.AppendLine("UPDATE ParcelaFechamentoCartaoBandeira")
        lcStrBuilder.AppendLine("SET    Dt_CreditoBanco = DateAdd(Day,BandeiraCartao.Qt_PrazoRecebimento,FechamentoCartao.Dt_FechamentoCartao)")
        lcStrBuilder.AppendLine("FROM   FechamentoCartao")
        lcStrBuilder.AppendLine("       INNER JOIN FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartao.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "              And FechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartao.Cd_FechamentoCartao")
        lcStrBuilder.AppendLine("       INNER JOIN ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "              And ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        lcStrBuilder.AppendLine(vbTab & vbTab & vbTab & vbTab & "  And ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao = FechamentoCartaoBandeira.Cd_BandeiraCartao")
        lcStrBuilder.AppendLine(vbTab & "   INNER JOIN BandeiraCartao ON BandeiraCartao.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine(vbTab & "                            AND BandeiraCartao.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("WHERE  FechamentoCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lcStrBuilder.AppendLine("       And BandeiraCartao.Cd_BandeiraCartao = @CdBandeiraCartao")
        lcStrBuilder.AppendLine(vbTab & "   And Dt_CreditoBanco <> DateAdd(Day,BandeiraCartao.Qt_PrazoRecebimento,FechamentoCartao.Dt_FechamentoCartao)")


        Return lcStrBuilder.ToString
    End Function
    Friend Shared Function _existeExtratoEletronicoParaBandeiraSQL() As String
        Dim lcStrBuilder As New StringBuilder

        lcStrBuilder.AppendLine("Select IsNull(Count(BandeiraCartao.Cd_BandeiraCartao), 0) As Qt_Econtrado")
        lcStrBuilder.AppendLine("FROM   BandeiraCartao")
        lcStrBuilder.AppendLine("INNER Join BandeiraCartaoContratoEDI ON BandeiraCartaoContratoEDI.Cd_PessoaUsuaria = BandeiraCartao.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("And BandeiraCartaoContratoEDI.Cd_BandeiraCartao = BandeiraCartao.Cd_BandeiraCartao")
        lcStrBuilder.AppendLine("INNER Join ContratoEDI ON ContratoEDI.Cd_PessoaUsuaria = BandeiraCartaoContratoEDI.Cd_PessoaUsuaria")
        lcStrBuilder.AppendLine("And ContratoEDI.Cd_AdministradoraCartaoEDI = BandeiraCartaoContratoEDI.Cd_AdministradoraCartaoEDI")
        lcStrBuilder.AppendLine("And ContratoEDI.Cd_BandeiraCartaoEDI = BandeiraCartaoContratoEDI.Cd_BandeiraCartaoEDI")
        lcStrBuilder.AppendLine("WHERE  BandeiraCartao.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        lcStrBuilder.AppendLine("And BandeiraCartao.Cd_BandeiraCartao = @CdBandeiraCartao")
        lcStrBuilder.AppendLine("And Convert(Date,ContratoEDI.Dt_InicioUtilizacaoEDI) <= @DtCreditoBanco")


        Return lcStrBuilder.ToString
    End Function
#End Region

End Class
