' Builds SQL Server command text for the EstoqueFisicoCombustivelPAF table and returns it as
' strings; nothing here opens a connection or binds values, so callers must add parameters with
' matching names. The select builders share one pattern: a fixed column list, then an optional
' WHERE made only from key arguments that are not zero or default. The insert, update and delete
' texts address one row by the three-column key Cd_PessoaUsuaria, Dt_Referencia and No_Tanque. Two
' pairs of builders store and later check integrity values: a per-row BINARY_CHECKSUM over the
' print flag and stock quantity, and a row count kept in CheckSumTabela.
Imports System.Text

Friend Class EstoqueFisicoCombustivelPAFDALSQL

#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Comando para consultar o objeto de negócio pela chave primária
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtReferencia As Date = Nothing, _
                                               Optional ByVal NoTanque As Byte = 0) As String

        ' Each key argument adds a filter only when it differs from its type's default, so zero or
        ' the default Date means "any value", and with all three left out there is no WHERE and
        ' every row is returned. The placeholders here have no underscores (@CdPessoaUsuaria,
        ' @DtReferencia, @NoTanque), unlike the insert, update and delete commands, so the caller
        ' must bind these exact names.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Dt_Referencia,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_ImpressaoConcluida,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.No_Tanque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Qt_Estoque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_Sincronizado,")
        ' BINARY_CHECKSUM(*) covers every column of the row, No_CheckSumPAF included, so the value
        ' changes on any column edit and also after the per-row checksum is recomputed.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        SQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")

        ' The Where flag writes "WHERE" before the first filter that is used and "And" before each
        ' later one, whichever arguments are skipped.
        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        ' Comparing a Date with Nothing tests it against the Date default, so only an explicitly
        ' given date adds this filter.
        If DtReferencia <> Nothing Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Dt_Referencia=@DtReferencia")

        End If

        ' NoTanque is a Byte, so 1 to 255 can be filtered; tank 0 cannot be selected by this
        ' filter and instead means "all tanks".
        If NoTanque <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.No_Tanque=@NoTanque")

        End If

        ' Example: CdPessoaUsuaria = 5, DtReferencia left out, NoTanque = 2 yields WHERE on
        ' Cd_PessoaUsuaria=@CdPessoaUsuaria followed by "And" No_Tanque=@NoTanque, each on its own
        ' line.
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Comando para consultar o objeto do negocio pela sua chave
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As String

        ' Produces the same text as _consultarSQLSelect, with the same skip-on-default filters and
        ' unprefixed parameter names, but all three key arguments must be passed; they are only
        ' read.
        Dim SQL As New StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Dt_Referencia,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_ImpressaoConcluida,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.No_Tanque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Qt_Estoque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_Sincronizado,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        SQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtReferencia <> Nothing Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Dt_Referencia=@DtReferencia")

        End If

        If NoTanque <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.No_Tanque=@NoTanque")

        End If

        Return SQL.ToString

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As String

        Dim SQL As New StringBuilder

        ' Returns the row columns without any checksum, so a caller only needs to know whether
        ' rows come back for the given key.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Dt_Referencia,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_ImpressaoConcluida,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.No_Tanque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Qt_Estoque,")
        SQL.AppendLine("       EstoqueFisicoCombustivelPAF.Ic_Sincronizado")

        SQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtReferencia <> Nothing Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Dt_Referencia=@DtReferencia")

        End If

        If NoTanque <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.No_Tanque=@NoTanque")

        End If

        Return SQL.ToString

    End Function

    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef DtReferencia As Date, ByRef NoTanque As Byte) As String

        Dim SQL As New StringBuilder

        ' Returns only the whole-row checksum, so a caller can compare it with a previously read
        ' No_CheckSum to see whether the row changed since then.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        SQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")

        Dim Where As Boolean

        If CdPessoaUsuaria <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If DtReferencia <> Nothing Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.Dt_Referencia=@DtReferencia")

        End If

        If NoTanque <> 0 Then

            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("EstoqueFisicoCombustivelPAF.No_Tanque=@NoTanque")

        End If

        Return SQL.ToString

    End Function

#End Region


    ''' <summary>
    ''' Comando para inserir um objeto de negocio
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        ' The placeholders use the underscored column names (@Cd_PessoaUsuaria and so on);
        ' No_CheckSumPAF is not set here, so the per-row checksum command has to run after an
        ' insert for row validation to return zero.
        Dim SQL As New StringBuilder

        SQL.AppendLine("INSERT INTO EstoqueFisicoCombustivelPAF")
        SQL.AppendLine("           (Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Dt_Referencia")
        SQL.AppendLine("           ,Ic_ImpressaoConcluida")
        SQL.AppendLine("           ,No_Tanque")
        SQL.AppendLine("           ,Qt_Estoque")
        SQL.AppendLine("           ,Ic_Sincronizado)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Dt_Referencia")
        SQL.AppendLine("           ,@Ic_ImpressaoConcluida")
        SQL.AppendLine("           ,@No_Tanque")
        SQL.AppendLine("           ,@Qt_Estoque")
        SQL.AppendLine("           ,@Ic_Sincronizado)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Comando para atualiar um objeto de negocios
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        ' Only the print flag, quantity and sync flag change; the key columns just locate the row.
        ' Because Qt_Estoque or Ic_ImpressaoConcluida may change, the stored per-row checksum no
        ' longer matches until _selectUpDateCheckSumDeRegistroPAFSQL runs again for the same key.
        Dim SQL As New StringBuilder

        SQL.AppendLine("Update EstoqueFisicoCombustivelPAF")
        SQL.AppendLine("SET    Ic_ImpressaoConcluida = @Ic_ImpressaoConcluida")
        SQL.AppendLine("      ,Qt_Estoque = @Qt_Estoque")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        SQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return SQL.ToString

    End Function


    ''' <summary>
    ''' Comando para excluir um objeto de negocios
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        ' Removes at most the row matching the full key, which lowers the row count, so the table
        ' count in CheckSumTabela has to be refreshed afterwards or table validation reports a
        ' difference.
        Dim SQL As New StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        SQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return SQL.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder

        sSQL.AppendLine("Update EstoqueFisicoCombustivelPAF")
        ' The literal and the two columns must stay identical to those in
        ' _selectValidarCheckSumDeRegistroPAFSQL; any change to the list in one command but not
        ' the other makes every row fail validation.
        sSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_ImpressaoConcluida")
        sSQL.AppendLine("      ,Qt_Estoque)")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        sSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return sSQL.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder

        sSQL.AppendLine("UPDATE CheckSumTabela")
        ' Stores the current row count, not a hash, as this table's value in CheckSumTabela. If no
        ' row exists there with this Nm_Tabela, the update affects nothing.
        sSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EstoqueFisicoCombustivelPAF)")
        sSQL.AppendLine("WHERE  Nm_Tabela = 'EstoqueFisicoCombustivelPAF'")

        Return sSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sSQL As New StringBuilder

        ' Result is the current count minus the stored count: with 12 stored and 13 rows present
        ' it returns 1, and 0 means the count matches. If CheckSumTabela has no entry for this
        ' table, the subquery yields NULL and so does the difference.
        sSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sSQL.AppendLine("                             FROM   CheckSumTabela")
        sSQL.AppendLine("                            WHERE  Nm_Tabela = 'EstoqueFisicoCombustivelPAF') As Qt_DiferencaCheckSum")
        sSQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")

        Return sSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sSQL As New StringBuilder

        ' Subtracts the freshly computed checksum from the stored one, so 0 means the print flag
        ' and quantity still match what was stored. Example: the stored value was computed with
        ' Qt_Estoque 100, and the column now holds 90, so the difference is almost always
        ' non-zero. No row is returned when the key does not exist.
        sSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_ImpressaoConcluida")
        sSQL.AppendLine("      ,Qt_Estoque)")
        sSQL.AppendLine("FROM   EstoqueFisicoCombustivelPAF")
        sSQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sSQL.AppendLine("       And Dt_Referencia = @Dt_Referencia")
        sSQL.AppendLine("       And No_Tanque = @No_Tanque")

        Return sSQL.ToString

    End Function

End Class
