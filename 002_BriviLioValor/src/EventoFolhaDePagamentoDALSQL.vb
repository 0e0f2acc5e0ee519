''' <summary>
''' Builds SQL Server command text for the EventoFolhaDePagamento table and returns it as strings.
''' No method here opens a connection or binds values, so the caller must supply every @ parameter
''' named in the text. New keys come from a locked read-then-increment of SequenciadorGeral. The
''' select builders append a WHERE clause only for key arguments that are non-zero, and a local flag
''' picks WHERE for the first predicate and And for the rest. Insert, update and delete address one
''' row by Cd_EventoFolhaDePagamento plus Cd_PessoaUsuaria, and another pair keeps a row count in
''' CheckSumTabela and compares the live count with it.
''' </summary>
Friend Class EventoFolhaDePagamentoDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _sql As New System.Text.StringBuilder

        ' The read and the increment share one transaction so no other session can take the same
        ' number between them. UPDLOCK with HOLDLOCK keeps the sequencer row locked until COMMIT.
        ' The returned value is the one read before the increment.
        _sql.AppendLine("BEGIN TRAN")
        ' The sequence number and Parametro.No_BD are joined as text and then converted back to
        ' integer. For example, sequence 57 and No_BD 3 give '573', which becomes 573. The
        ' conversion fails if the joined digits go beyond the int range.
        _sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined with no condition, so the select returns one row for each row in
        ' Parametro.
        _sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_EventoFolhaDePagamento'")
        ' The increment runs after the value is read, so the next call gets the following number.
        _sql.AppendLine("UPDATE SequenciadorGeral ")
        _sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _sql.AppendLine("WHERE  Nm_Atributo = 'Cd_EventoFolhaDePagamento'")
        _sql.AppendLine("COMMIT TRAN")

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdContaGerencial As Integer = 0,
                                                Optional ByVal CdEventoFolhaDePagamento As Integer = 0,
                                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                                Optional ByVal NmEventoFolhaDePagamento As String = "",
                                                Optional ByVal NoTipoEventoFolhaDePagamento As Integer = 0) As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT Distinct")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_PessoaUsuaria,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_ContaGerencial,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.Ic_Sincronizado,")
        _sql.AppendLine("       EventoFolhaDePagamento.Nm_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento,")
        _sql.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        ' Type numbers other than 1, 2 or 3 make this description column NULL.
        _sql.AppendLine("       Case No_TipoEventoFolhaDePagamento When 1 Then 'DESPESA' When 2 Then 'RECEBIMENTO DE CONTA' When 3 Then 'ESTORNO DE DESPESA' End As Ds_TipoEventoFolhaDePagamento,")
        ' The checksum covers every column of the joined row, so it changes when either the event
        ' or its linked ContaGerencial row changes. _obterNoCheckSumSQLSelect uses the same FROM
        ' and join, so the two values can be compared.
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")
        ' The left join keeps events whose ContaGerencial is missing; in that case
        ' Nm_ContaGerencial comes back NULL.
        _sql.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamento.Cd_PessoaUsuaria")
        _sql.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamento.Cd_ContaGerencial")

        ' The flag starts False, so the first active filter writes WHERE and every later one
        ' writes And. For example, CdContaGerencial=5 and CdPessoaUsuaria=2 produce "WHERE
        ' Cd_ContaGerencial=@CdContaGerencial And Cd_PessoaUsuaria=@CdPessoaUsuaria".
        Dim _and As Boolean

        ' For Integer, Nothing equals 0, so both tests pass only for a non-zero value. With all
        ' arguments left at their defaults, no WHERE is written and every row is returned.
        If CdContaGerencial <> Nothing And CdContaGerencial <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_ContaGerencial=@CdContaGerencial")
        End If

        If CdEventoFolhaDePagamento <> Nothing And CdEventoFolhaDePagamento <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If

        If CdPessoaUsuaria <> Nothing And CdPessoaUsuaria <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        ' The name is trimmed only for this test and never enters the SQL.
        If NmEventoFolhaDePagamento.Trim <> Nothing And NmEventoFolhaDePagamento.Trim <> "" Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            ' Upper is applied only to the column, so matching ignores case only if the bound
            ' value is already uppercase. Wildcards must also be inside the bound value for a
            ' partial match.
            _sql.AppendLine("Upper(EventoFolhaDePagamento.Nm_EventoFolhaDePagamento) Like @NmEventoFolhaDePagamento")
        End If

        If NoTipoEventoFolhaDePagamento <> Nothing And NoTipoEventoFolhaDePagamento <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento=@NoTipoEventoFolhaDePagamento")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The arguments are ByRef but are only read, so the caller's variables are left unchanged. If
    ''' both are zero, the query has no WHERE and returns the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdEventoFolhaDePagamento As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT Distinct")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_PessoaUsuaria,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_ContaGerencial,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.Ic_Sincronizado,")
        _sql.AppendLine("       EventoFolhaDePagamento.Nm_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento,")
        _sql.AppendLine("       ContaGerencial.Nm_ContaGerencial,")
        _sql.AppendLine("       Case No_TipoEventoFolhaDePagamento When 1 Then 'DESPESA' When 2 Then 'RECEBIMENTO DE CONTA' When 3 Then 'ESTORNO DE DESPESA' End As Ds_TipoEventoFolhaDePagamento,")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")
        _sql.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamento.Cd_PessoaUsuaria")
        _sql.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamento.Cd_ContaGerencial")

        Dim _and As Boolean

        If CdEventoFolhaDePagamento <> Nothing And CdEventoFolhaDePagamento <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If

        If CdPessoaUsuaria <> Nothing And CdPessoaUsuaria <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' This builder selects only the table's own columns, with no join and no checksum. A returned
    ''' row shows that the key pair exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdEventoFolhaDePagamento As Integer,
                                            ByRef CdPessoaUsuaria As Integer) As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_PessoaUsuaria,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_ContaGerencial,")
        _sql.AppendLine("       EventoFolhaDePagamento.Cd_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.Ic_Sincronizado,")
        _sql.AppendLine("       EventoFolhaDePagamento.Nm_EventoFolhaDePagamento,")
        _sql.AppendLine("       EventoFolhaDePagamento.No_TipoEventoFolhaDePagamento")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")

        Dim _and As Boolean

        If CdEventoFolhaDePagamento <> Nothing And CdEventoFolhaDePagamento <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If

        If CdPessoaUsuaria <> Nothing And CdPessoaUsuaria <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The result gives only the checksum for the keyed row. It can be compared with No_CheckSum
    ''' read earlier to see whether the row or its ContaGerencial changed in the meantime.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdEventoFolhaDePagamento As Integer,
                                           ByRef CdPessoaUsuaria As Integer) As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT ")
        _sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")
        _sql.AppendLine("       LEFT JOIN ContaGerencial On ContaGerencial.Cd_PessoaUsuaria = EventoFolhaDePagamento.Cd_PessoaUsuaria")
        _sql.AppendLine("                                And ContaGerencial.Cd_ContaGerencial = EventoFolhaDePagamento.Cd_ContaGerencial")

        Dim _and As Boolean

        If CdEventoFolhaDePagamento <> Nothing And CdEventoFolhaDePagamento <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_EventoFolhaDePagamento=@CdEventoFolhaDePagamento")
        End If

        If CdPessoaUsuaria <> Nothing And CdPessoaUsuaria <> 0 Then
            If Not _and Then
                _sql.AppendLine("WHERE    ")
                _and = True
            Else
                _sql.AppendLine("         And ")
            End If
            _sql.AppendLine("EventoFolhaDePagamento.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return _sql.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("INSERT INTO EventoFolhaDePagamento")
        _sql.AppendLine("           (Cd_ContaGerencial")
        _sql.AppendLine("           ,Cd_EventoFolhaDePagamento")
        _sql.AppendLine("           ,Cd_PessoaUsuaria")
        _sql.AppendLine("           ,Ic_Sincronizado")
        _sql.AppendLine("           ,Nm_EventoFolhaDePagamento")
        _sql.AppendLine("           ,No_TipoEventoFolhaDePagamento)")
        _sql.AppendLine("VALUES")
        _sql.AppendLine("           (@Cd_ContaGerencial")
        _sql.AppendLine("           ,@Cd_EventoFolhaDePagamento")
        _sql.AppendLine("           ,@Cd_PessoaUsuaria")
        _sql.AppendLine("           ,@Ic_Sincronizado")
        _sql.AppendLine("           ,@Nm_EventoFolhaDePagamento")
        _sql.AppendLine("           ,@No_TipoEventoFolhaDePagamento)")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The two key columns appear only in WHERE, so an update can never move a row to a different
    ''' key or owner.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update EventoFolhaDePagamento")
        _sql.AppendLine("SET    Cd_ContaGerencial = @Cd_ContaGerencial")
        _sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_EventoFolhaDePagamento = @Nm_EventoFolhaDePagamento")
        _sql.AppendLine("      ,No_TipoEventoFolhaDePagamento = @No_TipoEventoFolhaDePagamento")
        _sql.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' Both key columns are required, so a matching event number alone deletes nothing when it
    ''' belongs to another Cd_PessoaUsuaria.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("DELETE ")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")
        _sql.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return _sql.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("Update EventoFolhaDePagamento")
        _sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_ContaGerencial")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_EventoFolhaDePagamento")
        _sql.AppendLine("      ,No_TipoEventoFolhaDePagamento")
        ' This statement targets one row by the same two-column key used by the update and delete
        ' statements.
        _sql.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The stored value is a row count, not a hash. If CheckSumTabela has no row for this table,
    ''' the update changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("UPDATE CheckSumTabela")
        _sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM EventoFolhaDePagamento)")
        _sql.AppendLine("WHERE  Nm_Tabela = 'EventoFolhaDePagamento'")

        Return _sql.ToString

    End Function

    ''' <summary>
    ''' The result is the live row count minus the stored one. For example, 12 rows now against 10
    ''' stored gives 2, and 0 means the counts agree. If no CheckSumTabela row exists for the table,
    ''' the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _sql.AppendLine("                             FROM   CheckSumTabela")
        _sql.AppendLine("                            WHERE  Nm_Tabela = 'EventoFolhaDePagamento') As Qt_DiferencaCheckSum")
        _sql.AppendLine("FROM   EventoFolhaDePagamento")


        Return _sql.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _sql As New System.Text.StringBuilder

        _sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_ContaGerencial")
        _sql.AppendLine("      ,Ic_Sincronizado")
        _sql.AppendLine("      ,Nm_EventoFolhaDePagamento")
        _sql.AppendLine("      ,No_TipoEventoFolhaDePagamento")
        ' This statement is keyed by the same event-and-owner pair as the per-row update above it,
        ' so both address the same row.
        _sql.AppendLine("WHERE  Cd_EventoFolhaDePagamento = @Cd_EventoFolhaDePagamento")
        _sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return _sql.ToString

    End Function

End Class
