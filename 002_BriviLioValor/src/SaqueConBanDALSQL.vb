''' <summary>
''' Generates the SQL text for the SaqueConBan table and returns each statement as a string, for a
''' caller to run with bound parameters. The filtered SELECT builders add a WHERE clause only for
''' arguments that differ from their type's default. Each one writes WHERE before the first
''' condition and And before the rest, so the caller must bind exactly the @-parameters that were
''' emitted. The identifier batch reads and advances a key in SequenciadorGeral, and UPDATE and
''' DELETE address one row by Cd_PessoaUsuaria plus No_SaqueConBan. Two pairs of statements store
''' and later recompute a per-row checksum and a table row count, so the store and validate halves
''' of each pair must stay aligned.
''' </summary>
Friend Class SaqueConBanDALSQL

#Region "_consultarSQLSelectIdentificador"
    ''' <summary>
    ''' Returns a two-statement batch: the SELECT reads the current counter, then the UPDATE
    ''' advances it, so the value returned is the one before the increment. The FROM clause has no
    ''' join condition, so it yields one row for each Parametro row.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New Text.StringBuilder
        ' The key is built by text concatenation, not arithmetic. For example, No_Sequencial 15
        ' and No_BD 3 give '15' + '3' = '153', which converts to 153. Convert(integer, ...) raises
        ' an error once the joined digits exceed the int range.
        strSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        strSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        strSQL.AppendLine("WHERE   Nm_Atributo = 'No_SaqueConBan'")
        ' The increment must stay after the SELECT in the batch; reversing them would return the
        ' already-advanced number.
        strSQL.AppendLine("UPDATE SequenciadorGeral ")
        strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'No_SaqueConBan'")
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLSelect"
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                               Optional ByVal CdTipoLanCCBancaria As Byte = 0,
                                               Optional ByVal DtSaqueInicial As Date = Nothing,
                                               Optional ByVal DtSaqueFinal As Date = Nothing,
                                               Optional ByVal NoLancamentoCaixaGeral As Integer = 0,
                                               Optional ByVal NoLanCcBancaria As Integer = 0,
                                               Optional ByVal NoSaqueConBan As Integer = 0) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SaqueConBan.Cd_Agencia,")
        strSQL.AppendLine("       SaqueConBan.Cd_Banco,")
        strSQL.AppendLine("       SaqueConBan.Cd_Conta,")
        strSQL.AppendLine("       SaqueConBan.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       SaqueConBan.Cd_TipoLanCCBancaria,")
        strSQL.AppendLine("       SaqueConBan.Ds_Historico,")
        strSQL.AppendLine("       SaqueConBan.Dt_Saque,")
        strSQL.AppendLine("       SaqueConBan.Ic_Sincronizado,")
        strSQL.AppendLine("       SaqueConBan.Id_Lancamento,")
        strSQL.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        strSQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        strSQL.AppendLine("       SaqueConBan.No_SaqueConBan,")
        strSQL.AppendLine("       SaqueConBan.Vl_Saque,")
        strSQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        ' BINARY_CHECKSUM(*) covers every column of the joined row, not just SaqueConBan. The
        ' value is comparable with the one from _obterNoCheckSumSQLSelect only while both keep the
        ' same FROM and joins.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SaqueConBan")
        ' These are inner joins, so a withdrawal with no matching type, bank-account entry or cash
        ' entry does not appear in the result.
        strSQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = SaqueConBan.Cd_TipoLanCCBancaria")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCcBancaria.No_LanCcBancaria = SaqueConBan.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCaixaGeral.No_LancamentoCaixaGeral = SaqueConBan.No_LancamentoCaixaGeral")
        ' QdFiltros starts False and becomes True after the first condition, so each later
        ' condition is prefixed with And instead of a second WHERE.
        Dim QdFiltros As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If CdTipoLanCCBancaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Cd_TipoLanCCBancaria=@CdTipoLanCCBancaria")
        End If
        ' The date range is applied only when both dates differ from Nothing (#1/1/0001#);
        ' supplying just one of them adds no date condition. Between includes both end dates.
        If DtSaqueInicial <> Nothing And DtSaqueFinal <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Dt_Saque Between @DtSaqueInicial AND @DtSaqueFinal")
        End If
        If NoLancamentoCaixaGeral <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_LancamentoCaixaGeral=@NoLancamentoCaixaGeral")
        End If
        If NoLanCcBancaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_LanCcBancaria=@NoLanCcBancaria")
        End If
        If NoSaqueConBan <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_SaqueConBan=@NoSaqueConBan")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_obterSQLSelect"
    ''' <summary>
    ''' Builds the same SELECT and joins as _consultarSQLSelect, but filters only on the two key
    ''' columns. The ByRef arguments are only read. A zero in either one drops that condition, and
    ''' two zeros return all rows.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                           ByRef NoSaqueConBan As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SaqueConBan.Cd_Agencia,")
        strSQL.AppendLine("       SaqueConBan.Cd_Banco,")
        strSQL.AppendLine("       SaqueConBan.Cd_Conta,")
        strSQL.AppendLine("       SaqueConBan.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       SaqueConBan.Cd_TipoLanCCBancaria,")
        strSQL.AppendLine("       SaqueConBan.Ds_Historico,")
        strSQL.AppendLine("       SaqueConBan.Dt_Saque,")
        strSQL.AppendLine("       SaqueConBan.Ic_Sincronizado,")
        strSQL.AppendLine("       SaqueConBan.Id_Lancamento,")
        strSQL.AppendLine("       LanCaixaGeral.No_LancamentoCaixaGeral,")
        strSQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        strSQL.AppendLine("       SaqueConBan.No_SaqueConBan,")
        strSQL.AppendLine("       SaqueConBan.Vl_Saque,")
        strSQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SaqueConBan")
        strSQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = SaqueConBan.Cd_TipoLanCCBancaria")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCcBancaria.No_LanCcBancaria = SaqueConBan.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCaixaGeral.No_LancamentoCaixaGeral = SaqueConBan.No_LancamentoCaixaGeral")
        Dim QdFiltros As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoSaqueConBan <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_SaqueConBan=@NoSaqueConBan")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_existeSQLSelect"
    ''' <summary>
    ''' Reads SaqueConBan alone, with no joins and no checksum column. It therefore finds a row even
    ''' when its related type or entry rows are absent, which the joined queries would drop.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                            ByRef NoSaqueConBan As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       SaqueConBan.Cd_PessoaUsuaria,")
        strSQL.AppendLine("       SaqueConBan.Cd_Agencia,")
        strSQL.AppendLine("       SaqueConBan.Cd_Banco,")
        strSQL.AppendLine("       SaqueConBan.Cd_Conta,")
        strSQL.AppendLine("       SaqueConBan.Cd_TipoLanCCBancaria,")
        strSQL.AppendLine("       SaqueConBan.Ds_Historico,")
        strSQL.AppendLine("       SaqueConBan.Dt_Saque,")
        strSQL.AppendLine("       SaqueConBan.Ic_Sincronizado,")
        strSQL.AppendLine("       SaqueConBan.Id_Lancamento,")
        strSQL.AppendLine("       SaqueConBan.No_LancamentoCaixaGeral,")
        strSQL.AppendLine("       SaqueConBan.No_LanCcBancaria,")
        strSQL.AppendLine("       SaqueConBan.No_SaqueConBan,")
        strSQL.AppendLine("       SaqueConBan.Vl_Saque")
        strSQL.AppendLine("FROM   SaqueConBan")
        Dim QdFiltros As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoSaqueConBan <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_SaqueConBan=@NoSaqueConBan")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_obterNoCheckSumSQLSelect"
    ''' <summary>
    ''' Returns only the checksum over the same joined row as _obterSQLSelect. A caller can compare
    ''' it with a previously read No_CheckSum to tell whether any joined column changed. Keeping the
    ''' joins identical to that method is what makes the two values comparable.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer,
                                                     ByRef NoSaqueConBan As Integer) As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   SaqueConBan")
        strSQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = SaqueConBan.Cd_TipoLanCCBancaria")
        strSQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCcBancaria.No_LanCcBancaria = SaqueConBan.No_LanCcBancaria")
        strSQL.AppendLine("       INNER JOIN LanCaixaGeral On LanCaixaGeral.Cd_PessoaUsuaria = SaqueConBan.Cd_PessoaUsuaria")
        strSQL.AppendLine("       	                               And LanCaixaGeral.No_LancamentoCaixaGeral = SaqueConBan.No_LancamentoCaixaGeral")
        Dim QdFiltros As Boolean
        If CdPessoaUsuaria <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoSaqueConBan <> Nothing Then
            If Not QdFiltros Then
                strSQL.AppendLine("WHERE    ")
                QdFiltros = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("SaqueConBan.No_SaqueConBan=@NoSaqueConBan")
        End If
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLInsert"
    ''' <summary>
    ''' The caller supplies every column, including the key No_SaqueConBan; the statement generates
    ''' nothing itself.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("INSERT INTO SaqueConBan")
        strSQL.AppendLine("           (Cd_Agencia")
        strSQL.AppendLine("           ,Cd_Banco")
        strSQL.AppendLine("           ,Cd_Conta")
        strSQL.AppendLine("           ,Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,Cd_TipoLanCCBancaria")
        strSQL.AppendLine("           ,Ds_Historico")
        strSQL.AppendLine("           ,Dt_Saque")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Id_Lancamento")
        strSQL.AppendLine("           ,No_LancamentoCaixaGeral")
        strSQL.AppendLine("           ,No_LanCcBancaria")
        strSQL.AppendLine("           ,No_SaqueConBan")
        strSQL.AppendLine("           ,Vl_Saque)")
        strSQL.AppendLine("VALUES")
        ' Parameter names here use underscores, such as @Cd_PessoaUsuaria, unlike the
        ' @CdPessoaUsuaria names in the SELECT builders, so each statement needs its own parameter
        ' names.
        strSQL.AppendLine("           (@Cd_Agencia")
        strSQL.AppendLine("           ,@Cd_Banco")
        strSQL.AppendLine("           ,@Cd_Conta")
        strSQL.AppendLine("           ,@Cd_PessoaUsuaria")
        strSQL.AppendLine("           ,@Cd_TipoLanCCBancaria")
        strSQL.AppendLine("           ,@Ds_Historico")
        strSQL.AppendLine("           ,@Dt_Saque")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Id_Lancamento")
        strSQL.AppendLine("           ,@No_LancamentoCaixaGeral")
        strSQL.AppendLine("           ,@No_LanCcBancaria")
        strSQL.AppendLine("           ,@No_SaqueConBan")
        strSQL.AppendLine("           ,@Vl_Saque)")
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLUpdate"
    ''' <summary>
    ''' The key columns Cd_PessoaUsuaria and No_SaqueConBan appear only in the WHERE clause, so this
    ''' statement cannot change a row's key. No_CheckSumPAF is not recomputed here.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update SaqueConBan")
        strSQL.AppendLine("Set    Cd_Agencia = @Cd_Agencia")
        strSQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        strSQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        strSQL.AppendLine("      ,Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")
        strSQL.AppendLine("      ,Ds_Historico = @Ds_Historico")
        strSQL.AppendLine("      ,Dt_Saque = @Dt_Saque")
        strSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Id_Lancamento = @Id_Lancamento")
        strSQL.AppendLine("      ,No_LancamentoCaixaGeral = @No_LancamentoCaixaGeral")
        strSQL.AppendLine("      ,No_LanCcBancaria = @No_LanCcBancaria")
        strSQL.AppendLine("      ,Vl_Saque = @Vl_Saque")
        ' Both key parts must be bound; with the composite key, at most one row is affected.
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_SaqueConBan = @No_SaqueConBan")
        Return strSQL.ToString
    End Function
#End Region
#Region "_consultarSQLDelete"
    ''' <summary>
    ''' Removes the one row that matches the composite key. The count stored in CheckSumTabela stays
    ''' unchanged until _selectUpDateCheckSumDeTabelaPAFSQL runs again.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   SaqueConBan")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_SaqueConBan = @No_SaqueConBan")
        Return strSQL.ToString
    End Function
#End Region

#Region "_selectUpDateCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Stores a checksum of one row's non-key columns in No_CheckSumPAF. It must run after each
    ''' insert or update of that row, or _selectValidarCheckSumDeRegistroPAFSQL will report a
    ''' non-zero difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("Update SaqueConBan")
        ' The fixed literal is the first argument, followed by the non-key columns. This exact
        ' argument list must match the one in _selectValidarCheckSumDeRegistroPAFSQL, or the two
        ' checksums never agree.
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        strSQL.AppendLine("      ,Cd_Banco")
        strSQL.AppendLine("      ,Cd_Conta")
        strSQL.AppendLine("      ,Cd_TipoLanCCBancaria")
        strSQL.AppendLine("      ,Ds_Historico")
        strSQL.AppendLine("      ,Dt_Saque")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Id_Lancamento")
        strSQL.AppendLine("      ,No_LancamentoCaixaGeral")
        strSQL.AppendLine("      ,No_LanCcBancaria")
        strSQL.AppendLine("      ,Vl_Saque)")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_SaqueConBan = @No_SaqueConBan")

        Return strSQL.ToString
    End Function
#End Region
#Region "_selectUpDateCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Stores the current row count, not a checksum, in the CheckSumTabela row named 'SaqueConBan'.
    ''' The UPDATE changes nothing if that row does not already exist.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM SaqueConBan)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'SaqueConBan'")
        Return strSQL.ToString
    End Function
#End Region
#Region "_selectValidarCheckSumDeTabelaPAFSQL"
    ''' <summary>
    ''' Returns the live row count minus the stored count. For example, 12 rows against a stored 10
    ''' gives 2, and 0 means the two agree. If CheckSumTabela has no 'SaqueConBan' row, the subquery
    ''' is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'SaqueConBan') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   SaqueConBan")

        Return strSQL.ToString
    End Function
#End Region
#Region "_selectValidarCheckSumDeRegistroPAFSQL"
    ''' <summary>
    ''' Recomputes the row checksum with the same literal and columns used when it was stored and
    ''' subtracts it from No_ChecksumPAF. A result of 0 means the non-key columns match what was
    ''' last recorded. If no row matches the key, no row is returned.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        strSQL.AppendLine("      ,Cd_Banco")
        strSQL.AppendLine("      ,Cd_Conta")
        strSQL.AppendLine("      ,Cd_TipoLanCCBancaria")
        strSQL.AppendLine("      ,Ds_Historico")
        strSQL.AppendLine("      ,Dt_Saque")
        strSQL.AppendLine("      ,Ic_Sincronizado")
        strSQL.AppendLine("      ,Id_Lancamento")
        strSQL.AppendLine("      ,No_LancamentoCaixaGeral")
        strSQL.AppendLine("      ,No_LanCcBancaria")
        strSQL.AppendLine("      ,Vl_Saque)")
        strSQL.AppendLine("FROM   SaqueConBan")
        strSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        strSQL.AppendLine("       And No_SaqueConBan = @No_SaqueConBan")

        Return strSQL.ToString
    End Function
#End Region

End Class
