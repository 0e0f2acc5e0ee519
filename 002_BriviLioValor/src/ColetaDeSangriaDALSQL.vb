' Builds the SQL text for the ColetaDeSangria table: a locked read-and-increment of a shared
' sequence counter that yields new numbers, filtered selects, and insert, update and delete by the
' key Cd_PessoaUsuaria plus No_ColetaDeSangria. It also builds the PAF statements that store and
' verify a per-row checksum and a table row count. Each function creates its own StringBuilder and
' returns a string, so calls share no state and nothing is executed here. After data changes, the
' per-row PAF update and the table count update must run for the matching validation queries to
' return 0.
Imports System.Text

''' <summary>
''' All members are Friend and Shared, so they are called on the class without an instance and only
''' from within the same assembly.
''' </summary>
Friend Class ColetaDeSangriaDALSQL

#Region "Select Identificador"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim sql As New StringBuilder

        ' The whole batch is one transaction, and the SELECT takes an update lock on the counter
        ' row that is held until commit. Two callers therefore cannot both read the same
        ' No_Sequencial before one of them increments it. The number returned is the value as it
        ' was before the increment.
        sql.AppendLine("BEGIN TRANSACTION")
        ' The number is built by joining text, not by arithmetic: No_Sequencial 57 and
        ' Parametro.No_BD 3 become '57' + '3' = '573', which converts back to 573. If the joined
        ' digits exceed the integer range, the conversion raises an error.
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")

        ' Parametro is joined with no condition, so the query returns one row for each Parametro
        ' row. A single Parametro row yields a single number.
        sql.AppendLine("FROM    SequenciadorGeral WITH (UPDLOCK, HOLDLOCK), Parametro  ")

        sql.AppendLine("WHERE  Nm_Atributo = 'No_ColetaDeSangria'")

        ' Increments only the counter with the same Nm_Atributo, inside the same transaction, so
        ' the next caller reads the following value.
        sql.AppendLine("UPDATE SequenciadorGeral ")

        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")

        sql.AppendLine("WHERE  Nm_Atributo = 'No_ColetaDeSangria'")

        sql.AppendLine("COMMIT TRANSACTION")

        Return sql.ToString()

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Integer parameters default to Nothing, which is 0, and the Date parameter defaults to
    ''' Nothing, which is the minimum Date value. An argument equal to its default adds no
    ''' condition, so a 0 number or that minimum date cannot be used as a filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                                               Optional ByVal NoColetaDeSangria As Integer = Nothing, _
                                               Optional ByVal NoLanCcBancaria As Integer = Nothing, _
                                               Optional ByVal DtColetaSangria As Date = Nothing) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ColetaDeSangria.Cd_PessoaUsuaria,")
        sql.AppendLine("       ColetaDeSangria.Ds_Observacao,")
        sql.AppendLine("       ColetaDeSangria.Dt_ColetaSangria,")
        sql.AppendLine("       ColetaDeSangria.Ic_Sincronizado,")
        sql.AppendLine("       ColetaDeSangria.No_ColetaDeSangria,")
        sql.AppendLine("       ColetaDeSangria.No_LanCcBancaria,")
        sql.AppendLine("       ColetaDeSangria.Cd_TipoSangria,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ColetaDeSangria")

        ' flWhere makes the first active filter write WHERE and each later one write And. Example:
        ' CdPessoaUsuaria 0, NoColetaDeSangria 0, NoLanCcBancaria 15 and a set date give WHERE
        ' No_LanCcBancaria=@NoLanCcBancaria, And, followed by the date condition.
        Dim flWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoColetaDeSangria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        If NoLanCcBancaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.No_LanCcBancaria=@NoLanCcBancaria")
        End If

        If DtColetaSangria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            ' Converting the column to Date drops its time part, so a row matches whenever its
            ' stored value falls on that calendar day, whatever the time. @DtColetaSangria should
            ' be bound as a date with no time part.
            sql.AppendLine("Convert(Date,ColetaDeSangria.Dt_ColetaSangria)=@DtColetaSangria")
        End If

        ' ORDER BY is appended after any filters, so rows come back in ascending
        ' No_ColetaDeSangria order. Only this select sorts its results.
        sql.AppendLine("ORDER BY ColetaDeSangria.No_ColetaDeSangria")

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Returns the same columns under the same zero rule, filtered by the two key columns only and
    ''' without sorting. Non-zero values for both arguments target one key, while 0 for either one
    ''' widens the match. The ByRef arguments are only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                           ByRef NoColetaDeSangria As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ColetaDeSangria.Cd_PessoaUsuaria,")
        sql.AppendLine("       ColetaDeSangria.Ds_Observacao,")
        sql.AppendLine("       ColetaDeSangria.Dt_ColetaSangria,")
        sql.AppendLine("       ColetaDeSangria.Ic_Sincronizado,")
        sql.AppendLine("       ColetaDeSangria.No_ColetaDeSangria,")
        sql.AppendLine("       ColetaDeSangria.No_LanCcBancaria,")
        sql.AppendLine("       ColetaDeSangria.Cd_TipoSangria,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ColetaDeSangria")

        Dim flWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoColetaDeSangria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Uses the same key filters but returns no No_CheckSum, and No_LanCcBancaria comes before
    ''' No_ColetaDeSangria. Readers that use column indexes must follow this order rather than the
    ''' one in the other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                            ByRef NoColetaDeSangria As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       ColetaDeSangria.Cd_PessoaUsuaria,")
        sql.AppendLine("       ColetaDeSangria.Ds_Observacao,")
        sql.AppendLine("       ColetaDeSangria.Dt_ColetaSangria,")
        sql.AppendLine("       ColetaDeSangria.Ic_Sincronizado,")
        sql.AppendLine("       ColetaDeSangria.No_LanCcBancaria,")
        sql.AppendLine("       ColetaDeSangria.No_ColetaDeSangria,")
        sql.AppendLine("       ColetaDeSangria.Cd_TipoSangria")
        sql.AppendLine("FROM   ColetaDeSangria")

        Dim flWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoColetaDeSangria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return sql.ToString()

    End Function

    ''' <summary>
    ''' Reads only the row checksum under the key filters. The result can be compared with a
    ''' No_CheckSum taken earlier from _consultarSQLSelect or _obterSQLSelect to detect a change in
    ''' between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, _
                                                     ByRef NoColetaDeSangria As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   ColetaDeSangria")

        Dim flWhere As Boolean

        If CdPessoaUsuaria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If NoColetaDeSangria <> Nothing Then
            If flWhere = False Then
                sql.AppendLine("WHERE    ")
                flWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("ColetaDeSangria.No_ColetaDeSangria=@NoColetaDeSangria")
        End If

        Return sql.ToString()

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' No_ColetaDeSangria is bound by the caller, not generated by the insert; the identifier batch
    ''' above is this file's way to obtain a new number. Parameter names keep the column
    ''' underscores, unlike the filter placeholders.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String

        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO ColetaDeSangria")
        sql.AppendLine("           (Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ds_Observacao")
        sql.AppendLine("           ,Dt_ColetaSangria")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,No_LanCcBancaria")
        sql.AppendLine("           ,No_ColetaDeSangria")
        sql.AppendLine("           ,Cd_TipoSangria)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ds_Observacao")
        sql.AppendLine("           ,@Dt_ColetaSangria")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@No_LanCcBancaria")
        sql.AppendLine("           ,@No_ColetaDeSangria")
        sql.AppendLine("           ,@Cd_TipoSangria)")

        Return sql.ToString()

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Changes the five non-key columns of the row matched by Cd_PessoaUsuaria and
    ''' No_ColetaDeSangria, so neither key column can be changed by this statement. No_CheckSumPAF
    ''' is not recomputed here, so the PAF record update must follow for the record validation to
    ''' return 0.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update ColetaDeSangria")
        sql.AppendLine("SET    Ds_Observacao = @Ds_Observacao")
        sql.AppendLine("      ,Dt_ColetaSangria = @Dt_ColetaSangria")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,No_LanCcBancaria =@No_LanCcBancaria")
        sql.AppendLine("      ,Cd_TipoSangria =@Cd_TipoSangria")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return sql.ToString()

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes by the same two-column key. The row count stored in CheckSumTabela stays stale until
    ''' the table PAF update runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   ColetaDeSangria")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return sql.ToString()

    End Function

#End Region

#Region "Up-Date Registro PAF"

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("Update ColetaDeSangria")
        ' The checksum covers the literal string and only Ds_Observacao, Dt_ColetaSangria and
        ' Ic_Sincronizado. A change to No_LanCcBancaria or Cd_TipoSangria therefore does not alter
        ' No_CheckSumPAF. The literal and the column list must stay identical to those in the
        ' record validation query, or the two values will not match.
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Observacao")
        sql.AppendLine("      ,Dt_ColetaSangria")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return sql.ToString

    End Function

#End Region

#Region "Up-Date CheckSum de Tabela PAF"

    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        ' Stores the current row count under Nm_Tabela 'ColetaDeSangria'. If CheckSumTabela has no
        ' such row, nothing is written.
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ColetaDeSangria)")
        sql.AppendLine("WHERE  Nm_Tabela = 'ColetaDeSangria'")

        Return sql.ToString

    End Function

#End Region

#Region "Validar CheckSum de Tabela PAF"

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        ' Returns the current count minus the stored count. Example: a stored 120 with 121 rows
        ' now gives 1; 0 means the number of rows matches the last store, and a missing
        ' CheckSumTabela row gives NULL.
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'ColetaDeSangria') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   ColetaDeSangria")

        Return sql.ToString

    End Function

#End Region

#Region "Validar CheckSum de Registro PAF"

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        ' Returns the stored checksum minus one recomputed from the keyed row's current values.
        ' The result is 0 when the three covered columns are unchanged since the PAF record
        ' update, non-zero after an edit that did not refresh it, and NULL if No_CheckSumPAF was
        ' never written. No row is returned when the key matches nothing.
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ds_Observacao")
        sql.AppendLine("      ,Dt_ColetaSangria")
        sql.AppendLine("      ,Ic_Sincronizado)")
        sql.AppendLine("FROM   ColetaDeSangria")
        sql.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sql.AppendLine("       And No_ColetaDeSangria = @No_ColetaDeSangria")

        Return sql.ToString

    End Function

#End Region

End Class
