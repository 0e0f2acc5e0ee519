' Builds SQL Server command text for the LanCcBancaria table and the tables it links to. No method
' here opens a connection or runs anything: each one returns a string, and the caller executes it
' with the named parameters it refers to. The reads share one filter pattern in which a zero or
' default argument drops its WHERE condition. Their BINARY_CHECKSUM(*) columns cover the same FROM
' and JOIN, so a value read with a row can be compared with a fresh one. The writes come in pairs
' that must stay consistent: record and table checksum updates with their validators, and
' conciliation with its reversal. Every IN list is rebuilt through _listaDeNumerosSQL.
Imports System.Text
Imports System.Collections.Generic
Imports System.Globalization

Friend Class LanCcBancariaDALSQL

    ''' <summary>
    ''' Returns the next identifier and advances the counter in one batch. The SELECT joins the
    ''' current counter with Parametro.No_BD by text concatenation and converts the result to
    ''' integer. For example, a counter of 57 and No_BD of 3 give '57' + '3' = '573', so the method
    ''' returns 573. The value is read before the increment, so the number returned is the
    ''' pre-increment counter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("BEGIN TRAN")
        _SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' UPDLOCK with HOLDLOCK inside the explicit transaction keeps the counter row locked from
        ' the read until COMMIT. Without it, two concurrent callers could both read 57 before
        ' either increments, and both would get the same identifier.
        _SQL.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        _SQL.AppendLine("WHERE  Nm_Atributo = 'No_LanCcBancaria'")
        ' The increment must come after the SELECT and inside the same transaction. If it were
        ' moved before the SELECT, the number returned would skip a value.
        _SQL.AppendLine("UPDATE SequenciadorGeral ")
        _SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _SQL.AppendLine("WHERE  Nm_Atributo = 'No_LanCcBancaria'")
        _SQL.AppendLine("COMMIT TRAN")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Builds the list query with optional filters. A zero CdPessoaUsuaria or NoLanCcBancaria adds
    ''' no condition. If no filter is set, every row is returned. The caller must bind only the
    ''' parameters whose conditions were actually written.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional CdPessoaUsuaria As Integer = 0, Optional NoLanCcBancaria As Integer = 0, Optional DtInicial As Date = Nothing, Optional DtFinal As Date = Nothing) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       LanCcBancaria.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        _SQL.AppendLine("       LanCcBancaria.Cd_TipoLanCCBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Ds_Historico,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanPrevisto,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanRealizado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Conciliado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_LancamentoFeitoPeloSistema,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Sincronizado,")
        _SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Nm_Favorecido,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Saldo,")
        _SQL.AppendLine("       LanCcBancaria.Cd_ConciliacaoOFX,")
        _SQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        ' BINARY_CHECKSUM(*) covers every column of both joined tables. It is built the same way
        ' as the checksum in _obterNoCheckSumSQLSelect, so the two values can be compared for one
        ' row.
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   LanCcBancaria")
        _SQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = LanCcBancaria.Cd_TipoLanCCBancaria")

        ' Starts False, so the first active filter writes WHERE and each later one writes And.
        ' Adding a new filter must follow the same pattern, or the text gets a second WHERE or a
        ' dangling And.
        Dim LColocouWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLanCcBancaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")

        End If

        ' Date Nothing is the default Date value, so this tests whether each date was passed. The
        ' range applies only when both are set; passing one date alone adds no condition.
        If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            ' Converting to Date drops the time part. A row at 15:30 on the final day therefore
            ' still falls inside @DtInicial..@DtFinal.
            _SQL.AppendLine("Convert(Date,LanCcBancaria.Dt_LanPrevisto) Between @DtInicial And @DtFinal")
        End If

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Same select list and join as _consultarSQLSelect, without the date range. A zero argument
    ''' still removes its condition, so passing both as zero returns every row, not one. The ByRef
    ''' arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       LanCcBancaria.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        _SQL.AppendLine("       LanCcBancaria.Cd_TipoLanCCBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Ds_Historico,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanPrevisto,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanRealizado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Conciliado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_LancamentoFeitoPeloSistema,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Sincronizado,")
        _SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Nm_Favorecido,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Saldo,")
        _SQL.AppendLine("       LanCcBancaria.Cd_ConciliacaoOFX,")
        _SQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   LanCcBancaria")
        _SQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = LanCcBancaria.Cd_TipoLanCCBancaria")

        Dim LColocouWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLanCcBancaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")

        End If

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Reads LanCcBancaria alone, with no join to TipoLanCCBancaria and no checksum column. A row
    ''' is returned even when its type code has no matching type row. The column order differs from
    ''' the other selects, so read this result by column name rather than by position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       LanCcBancaria.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        _SQL.AppendLine("       LanCcBancaria.Cd_TipoLanCCBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Ds_Historico,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanPrevisto,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanRealizado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Conciliado,")
        _SQL.AppendLine("       LanCcBancaria.Ic_LancamentoFeitoPeloSistema,")
        _SQL.AppendLine("       LanCcBancaria.Ic_Sincronizado,")
        _SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Nm_Favorecido,")
        _SQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Saldo,")
        _SQL.AppendLine("       LanCcBancaria.Cd_ConciliacaoOFX")
        _SQL.AppendLine("FROM   LanCcBancaria")

        Dim LColocouWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLanCcBancaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")

        End If

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum for the same join and key filters used by _obterSQLSelect. A
    ''' caller can compare it with the No_CheckSum read earlier to see whether the row, or its
    ''' joined type row, has changed since. Zero arguments widen the filter exactly as in the other
    ''' selects.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef NoLanCcBancaria As Integer) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT ")
        _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _SQL.AppendLine("FROM   LanCcBancaria")
        _SQL.AppendLine("       INNER JOIN TipoLanCCBancaria On TipoLanCCBancaria.Cd_TipoLanCCBancaria = LanCcBancaria.Cd_TipoLanCCBancaria")

        Dim LColocouWhere As Boolean

        If CdPessoaUsuaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If NoLanCcBancaria <> 0 Then

            If LColocouWhere = False Then
                _SQL.AppendLine("WHERE    ")
                LColocouWhere = True
            Else
                _SQL.AppendLine("         And ")
            End If

            _SQL.AppendLine("LanCcBancaria.No_LanCcBancaria=@NoLanCcBancaria")

        End If

        Return _SQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("INSERT INTO LanCcBancaria")
        _SQL.AppendLine("           (Cd_Agencia")
        _SQL.AppendLine("           ,Cd_Banco")
        _SQL.AppendLine("           ,Cd_Conta")
        _SQL.AppendLine("           ,Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,Cd_TipoLanCCBancaria")
        _SQL.AppendLine("           ,Ds_Historico")
        _SQL.AppendLine("           ,Dt_LanPrevisto")
        _SQL.AppendLine("           ,Dt_LanRealizado")
        _SQL.AppendLine("           ,Ic_Conciliado")
        _SQL.AppendLine("           ,Ic_LancamentoFeitoPeloSistema")
        _SQL.AppendLine("           ,Ic_Sincronizado")
        _SQL.AppendLine("           ,Id_Lancamento")
        _SQL.AppendLine("           ,Nm_Favorecido")
        _SQL.AppendLine("           ,No_LanCcBancaria")
        _SQL.AppendLine("           ,Vl_Lancamento")
        _SQL.AppendLine("           ,Vl_Saldo")
        _SQL.AppendLine("           ,Cd_ConciliacaoOFX)")
        _SQL.AppendLine("VALUES")
        _SQL.AppendLine("           (@Cd_Agencia")
        _SQL.AppendLine("           ,@Cd_Banco")
        _SQL.AppendLine("           ,@Cd_Conta")
        _SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        _SQL.AppendLine("           ,@Cd_TipoLanCCBancaria")
        _SQL.AppendLine("           ,@Ds_Historico")
        _SQL.AppendLine("           ,@Dt_LanPrevisto")
        _SQL.AppendLine("           ,@Dt_LanRealizado")
        _SQL.AppendLine("           ,@Ic_Conciliado")
        _SQL.AppendLine("           ,@Ic_LancamentoFeitoPeloSistema")
        _SQL.AppendLine("           ,@Ic_Sincronizado")
        _SQL.AppendLine("           ,@Id_Lancamento")
        _SQL.AppendLine("           ,@Nm_Favorecido")
        _SQL.AppendLine("           ,@No_LanCcBancaria")
        _SQL.AppendLine("           ,@Vl_Lancamento")
        _SQL.AppendLine("           ,@Vl_Saldo")
        _SQL.AppendLine("           ,@Cd_ConciliacaoOFX)")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' The WHERE uses the composite key Cd_PessoaUsuaria plus No_LanCcBancaria. Neither key column
    ''' appears in SET, so an update can never move a row to another key. If no row matches, the
    ''' statement changes nothing and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("Update LanCcBancaria")
        _SQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        _SQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        _SQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        _SQL.AppendLine("      ,Cd_TipoLanCCBancaria = @Cd_TipoLanCCBancaria")
        _SQL.AppendLine("      ,Ds_Historico = @Ds_Historico")
        _SQL.AppendLine("      ,Dt_LanPrevisto = @Dt_LanPrevisto")
        _SQL.AppendLine("      ,Dt_LanRealizado = @Dt_LanRealizado")
        _SQL.AppendLine("      ,Ic_Conciliado = @Ic_Conciliado")
        _SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema = @Ic_LancamentoFeitoPeloSistema")
        _SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _SQL.AppendLine("      ,Id_Lancamento = @Id_Lancamento")
        _SQL.AppendLine("      ,Nm_Favorecido = @Nm_Favorecido")
        _SQL.AppendLine("      ,Vl_Lancamento = @Vl_Lancamento")
        _SQL.AppendLine("      ,Vl_Saldo = @Vl_Saldo")
        _SQL.AppendLine("      ,Cd_ConciliacaoOFX =@Cd_ConciliacaoOFX")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Removes the single row with the given composite key, without touching any related tables.
    ''' Compare _excluirLanCcBancariaSQL, which also clears the payment links and cash-flow rows.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("DELETE ")
        _SQL.AppendLine("FROM   LanCcBancaria")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Stores a per-row checksum in No_CheckSumPAF. It is taken over a fixed leading literal
    ''' followed by the listed columns; the key columns and Cd_ConciliacaoOFX are left out, so
    ''' changing those does not alter it. The literal and column list must stay identical to
    ''' _selectValidarCheckSumDeRegistroPAFSQL, or every row will fail validation.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("Update LanCcBancaria")
        _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Agencia")
        _SQL.AppendLine("      ,Cd_Banco")
        _SQL.AppendLine("      ,Cd_Conta")
        _SQL.AppendLine("      ,Cd_TipoLanCCBancaria")
        _SQL.AppendLine("      ,Ds_Historico")
        _SQL.AppendLine("      ,Dt_LanPrevisto")
        _SQL.AppendLine("      ,Dt_LanRealizado")
        _SQL.AppendLine("      ,Ic_Conciliado")
        _SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,Id_Lancamento")
        _SQL.AppendLine("      ,Nm_Favorecido")
        _SQL.AppendLine("      ,Vl_Lancamento")
        _SQL.AppendLine("      ,Vl_Saldo)")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Writes the current row count of LanCcBancaria into CheckSumTabela. This update must be run
    ''' again after rows are added or removed, or _selectValidarCheckSumDeTabelaPAFSQL will report a
    ''' difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("UPDATE CheckSumTabela")
        _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanCcBancaria)")
        _SQL.AppendLine("WHERE  Nm_Tabela = 'LanCcBancaria'")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count. For example, 120 rows against a stored
    ''' 118 gives 2, and a result of 0 means they agree. If CheckSumTabela has no row for this
    ''' table, the subquery is NULL and so is the difference.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _SQL.AppendLine("                             FROM   CheckSumTabela")
        _SQL.AppendLine("                            WHERE  Nm_Tabela = 'LanCcBancaria') As Qt_DiferencaCheckSum")
        _SQL.AppendLine("FROM   LanCcBancaria")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Recomputes the row checksum and subtracts it from the stored No_ChecksumPAF. A result of 0
    ''' means the listed columns still hash to the stored value. A nonzero result means the stored
    ''' value and the current data differ. No row is returned if the key does not exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Agencia")
        _SQL.AppendLine("      ,Cd_Banco")
        _SQL.AppendLine("      ,Cd_Conta")
        _SQL.AppendLine("      ,Cd_TipoLanCCBancaria")
        _SQL.AppendLine("      ,Ds_Historico")
        _SQL.AppendLine("      ,Dt_LanPrevisto")
        _SQL.AppendLine("      ,Dt_LanRealizado")
        _SQL.AppendLine("      ,Ic_Conciliado")
        _SQL.AppendLine("      ,Ic_LancamentoFeitoPeloSistema")
        _SQL.AppendLine("      ,Ic_Sincronizado")
        _SQL.AppendLine("      ,Id_Lancamento")
        _SQL.AppendLine("      ,Nm_Favorecido")
        _SQL.AppendLine("      ,Vl_Lancamento")
        _SQL.AppendLine("      ,Vl_Saldo)")
        _SQL.AppendLine("FROM   LanCcBancaria")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        _SQL.AppendLine("       And No_LanCcBancaria = @No_LanCcBancaria")

        Return _SQL.ToString

    End Function

    Friend Shared Function _consultarLancamentoBancarioReceitaSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("Select LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("       TipoLanCcBancaria.Nm_TipoLanCcBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Lancamento")
        _SQL.AppendLine("From   RecebimentoDeReceita")
        _SQL.AppendLine("       INNER JOIN Recebimento On Recebimento.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        _SQL.AppendLine("                             And Recebimento.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        _SQL.AppendLine("       INNER JOIN RecebimentoPorLanCCBancaria On RecebimentoPorLanCCBancaria.Cd_PessoaUsuaria = RecebimentoDeReceita.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And RecebimentoPorLanCCBancaria.No_Recebimento = RecebimentoDeReceita.No_Recebimento")
        _SQL.AppendLine("       INNER JOIN LanCcBancaria On LanCcBancaria.Cd_PessoaUsuaria = RecebimentoPorLanCCBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("                               And LanCcBancaria.No_LanCcBancaria = RecebimentoPorLanCCBancaria.No_LanCcBancaria")
        _SQL.AppendLine("       INNER JOIN TipoLanCcBancaria On TipoLanCcBancaria.Cd_TipoLanCcBancaria = LanCcBancaria.Cd_TipoLanCcBancaria")
        _SQL.AppendLine("WHERE  RecebimentoDeReceita.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And RecebimentoDeReceita.No_Receita = @NoReceita ")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

    Friend Shared Function _cosultarLancamentoBancarioPorContaAPagarSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine(" Select LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("        TipoLanCcBancaria.Nm_TipoLanCcBancaria,")
        _SQL.AppendLine("        LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("        LanCcBancaria.Dt_LanPrevisto,")
        _SQL.AppendLine("        LanCcBancaria.Dt_LanRealizado,")
        _SQL.AppendLine("        LanCcBancaria.Vl_Lancamento,")
        _SQL.AppendLine("        Pessoa.Nm_Pessoa")
        _SQL.AppendLine("From    PagamentoDeConta")
        _SQL.AppendLine("        INNER JOIN Pagamento On PagamentoDeConta.Cd_PessoaUsuaria = Pagamento.Cd_PessoaUsuaria")
        _SQL.AppendLine("                             And PagamentoDeConta.Cd_Pagamento = Pagamento.Cd_Pagamento")
        _SQL.AppendLine("        INNER JOIN PagamentoPorLanCCBancaria On PagamentoDeConta.Cd_PessoaUsuaria = PagamentoPorLanCCBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                             And PagamentoDeConta.Cd_Pagamento = PagamentoPorLanCCBancaria.Cd_Pagamento")
        _SQL.AppendLine("        INNER JOIN LanCcBancaria On PagamentoPorLanCCBancaria.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("                                 And PagamentoPorLanCCBancaria.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        _SQL.AppendLine("        INNER JOIN TipoLanCcBancaria On LanCcBancaria.Cd_TipoLanCcBancaria = TipoLanCcBancaria.Cd_TipoLanCcBancaria")
        ' LEFT JOIN keeps payments that have no matching Pessoa for Cd_Funcionario; those rows
        ' come back with Nm_Pessoa NULL instead of being dropped.
        _SQL.AppendLine("        LEFT  JOIN Pessoa ON Pessoa.Cd_Pessoa = PagamentoDeConta.Cd_Funcionario")
        _SQL.AppendLine("WHERE  PagamentoDeConta.Cd_PessoaUsuaria = @CdPessoaUsuaria ")
        _SQL.AppendLine("       And PagamentoDeConta.No_ContasAPagar = @NoContaAPagar")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Returns one Ds_Erro row per blocking rule, and an empty result means neither rule applies.
    ''' Both branches start from PagamentoPorLanCcBancaria, so an entry with no payment link never
    ''' produces a message. UNION ALL keeps both messages when both rules hit.
    ''' </summary>
    Friend Shared Function _regraQueImpedemExclusaoSQL() As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("--Regra que impedem a exclusão")
        _SQL.AppendLine("SELECT Distinct ")
        ' Style 103 formats the date as dd/mm/yyyy inside the message text. Ic_Conciliado <> 0
        ' treats any nonzero flag as conciliated.
        _SQL.AppendLine("       'Não é permitido excluir o lançamento bancário número:' + Convert(Varchar,PagamentoPorLanCcBancaria.No_LanCcBancaria) + ', ele foi conciliado em ' + Convert(Varchar,LanCcBancaria.Dt_LanRealizado,103) As Ds_Erro")
        _SQL.AppendLine("FROM   PagamentoPorLanCcBancaria ")
        _SQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        _SQL.AppendLine("WHERE  PagamentoPorLanCcBancaria.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
        _SQL.AppendLine("       And PagamentoPorLanCcBancaria.No_LanCcBancaria = @NoLanCcBancaria")
        _SQL.AppendLine("       And LanCcBancaria.Ic_Conciliado <> 0")
        _SQL.AppendLine("")

        _SQL.AppendLine("UNION ALL")
        _SQL.AppendLine("")

        _SQL.AppendLine("SELECT Distinct ")
        _SQL.AppendLine("       'Não é permitido excluir se já foi fechado o dia, o lançamento bancário número:' + Convert(Varchar,PagamentoPorLanCcBancaria.No_LanCcBancaria) + ', foi lançado em ' + Convert(Varchar,LanCcBancaria.Dt_LanPrevisto,103) + ', o ultimo fechamento diário foi em ' + Convert(Varchar,EmpresaUsuaria.Dt_UltimoFechamento,103) As Ds_Erro")
        _SQL.AppendLine("FROM   PagamentoPorLanCcBancaria ")
        _SQL.AppendLine("       INNER JOIN EmpresaUsuaria ON EmpresaUsuaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = PagamentoPorLanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And LanCcBancaria.No_LanCcBancaria = PagamentoPorLanCcBancaria.No_LanCcBancaria")
        _SQL.AppendLine("WHERE  PagamentoPorLanCcBancaria.Cd_PessoaUsuaria =  @CdPessoaUsuaria")
        _SQL.AppendLine("       And PagamentoPorLanCcBancaria.No_LanCcBancaria = @NoLanCcBancaria")
        ' Compares the expected date with the company's last daily close. An entry dated on the
        ' close day itself is not blocked, because the test is strictly less than.
        _SQL.AppendLine("       And LanCcBancaria.Dt_LanPrevisto < EmpresaUsuaria.Dt_UltimoFechamento")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Runs a cascade keyed on a snapshot of link rows, so the caller should check
    ''' _regraQueImpedemExclusaoSQL first. The keys are captured in a temp table before anything is
    ''' deleted, because once the link rows are gone they can no longer be found. Only entries
    ''' reached through PagamentoPorLanCcBancaria are deleted by this script.
    ''' </summary>
    Friend Shared Function _excluirLanCcBancariaSQL() As String

        Dim _SQL As New StringBuilder

        ' Drops a temp table left over from an earlier run in the same session. Without this,
        ' SELECT INTO would fail because the table already exists.
        _SQL.AppendLine("If Object_Id('tempdb..#RegistroAExcluir') Is Not Null DROP TABLE #RegistroAExcluir")
        _SQL.AppendLine("")

        _SQL.AppendLine("--Obtem as PK para exclusão")
        _SQL.AppendLine("SELECT Cd_PessoaUsuaria,")
        _SQL.AppendLine("       Cd_Pagamento,")
        _SQL.AppendLine("       No_LanCcBancaria")
        _SQL.AppendLine("INTO   #RegistroAExcluir")
        _SQL.AppendLine("FROM   PagamentoPorLanCcBancaria ")
        _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And No_LanCcBancaria = @NoLanCcBancaria")
        _SQL.AppendLine("")

        _SQL.AppendLine("--Exclusão")
        ' Joins on the payment key only, so every link row of each captured payment is removed,
        ' not just the one for @NoLanCcBancaria.
        _SQL.AppendLine("DELETE PagamentoPorLanCcBancaria")
        _SQL.AppendLine("FROM   #RegistroAExcluir")
        _SQL.AppendLine("       INNER JOIN PagamentoPorLanCcBancaria ON PagamentoPorLanCcBancaria.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And PagamentoPorLanCcBancaria.Cd_Pagamento = #RegistroAExcluir.Cd_Pagamento")
        _SQL.AppendLine("")

        ' The delete order runs from link and dependent rows toward Pagamento. It follows the
        ' references the temp table captured, ending with the payment tables that the earlier rows
        ' pointed to.
        _SQL.AppendLine("DELETE LancamentoFluxoCaixa")
        _SQL.AppendLine("FROM   #RegistroAExcluir")
        _SQL.AppendLine("       INNER JOIN LancamentoFluxoCaixa ON LancamentoFluxoCaixa.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And LancamentoFluxoCaixa.No_LanCcBancaria = #RegistroAExcluir.No_LanCcBancaria")
        _SQL.AppendLine("")

        _SQL.AppendLine("DELETE LanCcBancaria")
        _SQL.AppendLine("FROM   #RegistroAExcluir")
        _SQL.AppendLine("       INNER JOIN LanCcBancaria ON LanCcBancaria.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And LanCcBancaria.No_LanCcBancaria = #RegistroAExcluir.No_LanCcBancaria")
        _SQL.AppendLine("")

        _SQL.AppendLine("DELETE PagamentoDeConta")
        _SQL.AppendLine("FROM   #RegistroAExcluir")
        _SQL.AppendLine("       INNER JOIN PagamentoDeConta ON PagamentoDeConta.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And PagamentoDeConta.Cd_Pagamento = #RegistroAExcluir.Cd_Pagamento")
        _SQL.AppendLine("")

        _SQL.AppendLine("DELETE Pagamento")
        _SQL.AppendLine("FROM   #RegistroAExcluir")
        _SQL.AppendLine("       INNER JOIN Pagamento ON Pagamento.Cd_PessoaUsuaria = #RegistroAExcluir.Cd_PessoaUsuaria")
        _SQL.AppendLine("                 And Pagamento.Cd_Pagamento = #RegistroAExcluir.Cd_Pagamento")
        _SQL.AppendLine("")

        _SQL.AppendLine("If Object_Id('tempdb..#RegistroAExcluir') Is Not Null DROP TABLE #RegistroAExcluir")
        _SQL.AppendLine("")

        Return _SQL.ToString

    End Function

    Friend Shared Function _consultarLancamentoBancarioConciliacaoSQL(CdConBan As Integer, DtInicial As Date, DtFinal As Date, DsHistorico As String, CdConciliacaoOFX As Integer, IcConciliado As Boolean) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("")
        _SQL.AppendLine("Select LanCcBancaria.Cd_PessoaUsuaria,")
        _SQL.AppendLine("       LanCcBancaria.No_LanCcBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanPrevisto,")
        _SQL.AppendLine("       LanCcBancaria.Dt_LanRealizado,")
        _SQL.AppendLine("       TipoLanCCBancaria.Nm_TipoLanCCBancaria,")
        _SQL.AppendLine("       LanCcBancaria.Id_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Ds_Historico,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Lancamento,")
        _SQL.AppendLine("       LanCcBancaria.Vl_Saldo,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Banco,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Agencia,")
        _SQL.AppendLine("       LanCcBancaria.Cd_Conta,")
        _SQL.AppendLine("       LanCcBancaria.Cd_ConciliacaoOFX,")
        _SQL.AppendLine("       ConciliacaoOFX.Cd_Usuario,")
        ' When the left joins find no card close, the concatenation is NULL and IsNull returns an
        ' empty string instead.
        _SQL.AppendLine("       IsNull('FECH. CARTAO: ' + Convert(Varchar,FechamentoCartao.Cd_FechamentoCartao) + ' DE: ' + Convert(Varchar,FechamentoCartao.Dt_FechamentoCartao,103),'') As DsObservacao")
        _SQL.AppendLine("From   LanCcBancaria")
        _SQL.AppendLine("       INNER JOIN ConBan ON ConBan.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("	              And ConBan.Cd_Banco = LanCcBancaria.Cd_Banco")
        _SQL.AppendLine("				  And ConBan.Cd_Agencia = LanCcBancaria.Cd_Agencia")
        _SQL.AppendLine("				  And ConBan.Cd_Conta = LanCcBancaria.Cd_Conta")
        _SQL.AppendLine("	   INNER JOIN TipoLanCCBancaria ON TipoLanCCBancaria.Cd_TipoLanCCBancaria = LanCcBancaria.Cd_TipoLanCCBancaria")
        _SQL.AppendLine("	   LEFT JOIN  ParcelaFechamentoCartaoBandeira ON ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("	              And ParcelaFechamentoCartaoBandeira.No_LanCcBancaria = LanCcBancaria.No_LanCcBancaria")
        _SQL.AppendLine("	   LEFT JOIN  FechamentoCartaoBandeira ON FechamentoCartaoBandeira.Cd_PessoaUsuaria = ParcelaFechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _SQL.AppendLine("	              And FechamentoCartaoBandeira.Cd_FechamentoCartao = ParcelaFechamentoCartaoBandeira.Cd_FechamentoCartao")
        _SQL.AppendLine("                  And FechamentoCartaoBandeira.Cd_BandeiraCartao = ParcelaFechamentoCartaoBandeira.Cd_BandeiraCartao")
        _SQL.AppendLine("	   LEFT JOIN  FechamentoCartao ON FechamentoCartao.Cd_PessoaUsuaria = FechamentoCartaoBandeira.Cd_PessoaUsuaria")
        _SQL.AppendLine("	              And FechamentoCartao.Cd_FechamentoCartao = FechamentoCartaoBandeira.Cd_FechamentoCartao")
        _SQL.AppendLine("	   LEFT JOIN ConciliacaoOFX ON ConciliacaoOFX.Cd_PessoaUsuaria = LanCcBancaria.Cd_PessoaUsuaria")
        _SQL.AppendLine("	            And ConciliacaoOFX.Cd_ConciliacaoOFX = LanCcBancaria.Cd_ConciliacaoOFX")
        _SQL.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.AppendLine("       And LanCcBancaria.Ic_Conciliado = @IcConciliado")

        If CdConBan <> 0 Then
            _SQL.AppendLine("       And ConBan.Cd_ConBan = @CdConBan")
        End If

        If DsHistorico <> String.Empty Then
            ' The history text is written inline rather than as a parameter, with each single
            ' quote doubled so it stays within the literal. Passing Nothing compares equal to
            ' String.Empty in Visual Basic, so no condition is added.
            _SQL.Append("       And LanCcBancaria.Ds_Historico LIKE '%").Append(DsHistorico.Replace("'", "''")).AppendLine("%'")
        End If

        If CdConciliacaoOFX > 0 Then
            _SQL.AppendLine("       And LanCcBancaria.Cd_ConciliacaoOFX = @CdConciliacaoOFX")
        End If

        If IcConciliado = True Then
            ' As with the other selects, the date range applies only when both dates are set.
            ' BETWEEN on a datetime column compares against midnight of @DtFinal unless the caller
            ' passes a later time.
            If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
                _SQL.AppendLine("       And LanCcBancaria.Dt_LanRealizado between @DtInicial And @DtFinal")
            End If
            _SQL.AppendLine("ORDER BY LanCcBancaria.Dt_LanRealizado, LanCcBancaria.Vl_Lancamento DESC")
        Else
            If DtInicial <> Nothing AndAlso DtFinal <> Nothing Then
                _SQL.AppendLine("       And LanCcBancaria.Dt_LanPrevisto between @DtInicial And @DtFinal")
            End If
            _SQL.AppendLine("ORDER BY LanCcBancaria.Dt_LanPrevisto, LanCcBancaria.Vl_Lancamento DESC")
        End If

        Return _SQL.ToString

    End Function

    Friend Shared Function _conciliarLancamentoBancarioSQL(CdConciliacaoOFX As Integer, DsListExtratos As String, DsListNoLancamentos As String) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("UPDATE LanCcBancaria")
        _SQL.AppendLine("SET    Ic_Conciliado = 1")
        _SQL.AppendLine("      ,Dt_LanRealizado = @DtConciliacao")

        If CdConciliacaoOFX > 0 Then
            _SQL.AppendLine("      ,Cd_ConciliacaoOFX = @CdConciliacaoOFX")
        End If

        _SQL.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.Append("       And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(_listaDeNumerosSQL(DsListNoLancamentos))
        _SQL.Append("")

        ' The ExtratoOFX update exists only with a positive code. With 0, DsListExtratos is never
        ' parsed and @CdConciliacaoOFX need not be bound.
        If CdConciliacaoOFX > 0 Then

            _SQL.AppendLine("UPDATE  ExtratoOFX")
            _SQL.AppendLine("SET Cd_ConciliacaoOFX = @CdConciliacaoOFX")
            _SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
            _SQL.Append("       And Cd_ExtratoOFX IN ").AppendLine(_listaDeNumerosSQL(DsListExtratos))
            _SQL.Append("")

        End If

        _SQL.AppendLine("UPDATE LanCaixaGeral")
        _SQL.AppendLine("SET    Ic_Conciliado = 1")
        _SQL.AppendLine("      ,Dt_Conciliacao = @DtConciliacao")
        _SQL.AppendLine("FROM   LanCaixaGeral")
        _SQL.AppendLine("       INNER JOIN DepositoCCBancaria ON DepositoCCBancaria.Cd_PessoaUsuaria = LanCaixaGeral.Cd_PessoaUsuaria")
        _SQL.AppendLine("	              And DepositoCCBancaria.No_LancamentoCaixaGeral = LanCaixaGeral.No_LancamentoCaixaGeral")
        _SQL.AppendLine("WHERE  LanCaixaGeral.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' Append without a newline joins these conditions on one line; the leading spaces keep the
        ' words apart. The Ic_Conciliado = 0 test leaves already-conciliated cash entries with
        ' their original Dt_Conciliacao.
        _SQL.Append("       And LanCaixaGeral.Ic_Conciliado = 0")
        _SQL.Append("       And DepositoCCBancaria.No_LanCcBancaria IN ").AppendLine(_listaDeNumerosSQL(DsListNoLancamentos))

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Reverses conciliation for the listed entries. It clears the flag, the realized date and the
    ''' conciliation code, then deletes their LancamentoFluxoCaixa rows.
    ''' </summary>
    Friend Shared Function _desconciliarLancamentoBancarioSQL(CdConciliacaoOFX As Integer, DsListNoLancamentos As String) As String

        Dim _SQL As New StringBuilder

        _SQL.AppendLine("UPDATE LanCcBancaria")
        _SQL.AppendLine("SET    Ic_Conciliado = 0")
        _SQL.AppendLine("      ,Dt_LanRealizado = NULL")
        _SQL.AppendLine("      ,Cd_ConciliacaoOFX = NULL")
        _SQL.AppendLine("WHERE  LanCcBancaria.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.Append("           And LanCcBancaria.No_LanCcBancaria IN ").AppendLine(_listaDeNumerosSQL(DsListNoLancamentos))
        _SQL.AppendLine("")

        ' ExtratoOFX rows are released by conciliation code, not by a list. Every extract stamped
        ' with that code loses it, even if only some entries were listed.
        If CdConciliacaoOFX > 0 Then
            _SQL.AppendLine("UPDATE ExtratoOFX")
            _SQL.AppendLine("SET    Cd_ConciliacaoOFX = NULL")
            _SQL.AppendLine("WHERE  ExtratoOFX.Cd_PessoaUsuaria = @CdPessoaUsuaria")
            _SQL.AppendLine("           And ExtratoOFX.Cd_ConciliacaoOFX = @CdConciliacaoOFX")
            _SQL.AppendLine("")
        End If

        _SQL.AppendLine("DELETE")
        _SQL.AppendLine("FROM  LancamentoFluxoCaixa")
        _SQL.AppendLine("WHERE LancamentoFluxoCaixa.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        _SQL.Append("          And LancamentoFluxoCaixa.No_LanCcBancaria IN ").AppendLine(_listaDeNumerosSQL(DsListNoLancamentos))

        Return _SQL.ToString

    End Function

    ''' <summary>
    ''' Normalizes a comma list into an SQL IN list. It trims the text, strips leading "(" and
    ''' trailing ")" characters, splits on commas, skips blank items, and re-formats each item as an
    ''' invariant-culture Long. For example, "(12, 7,,30)" becomes "(12,7,30)". Nothing or an empty
    ''' string yields "()". Any item Long.Parse rejects, such as "7a", throws FormatException.
    ''' </summary>
    Private Shared Function _listaDeNumerosSQL(DsLista As String) As String

        Dim _itens As New List(Of String)

        For Each _item As String In If(DsLista, String.Empty).Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
            If _item.Trim() <> String.Empty Then
                ' Parsing and re-formatting means only digits and an optional sign reach the SQL
                ' text; the caller's original item text is never used. NumberStyles.Integer allows
                ' surrounding spaces, so " 7" parses to 7.
                _itens.Add(Long.Parse(_item, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture))
            End If
        Next

        Return "(" & String.Join(",", _itens) & ")"

    End Function

End Class
