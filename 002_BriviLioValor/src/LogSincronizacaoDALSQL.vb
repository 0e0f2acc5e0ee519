' Builds SQL Server command text for the LogSincronizacao table: filtered selects, insert, update
' and delete by Id_Sincronizacao, removal of old rows, and two integrity checks. The select
' builders share the WHERE/And chain and name their parameters without underscores. Insert,
' update, delete and the per-row check use underscored names such as @Id_Sincronizacao. The
' integrity checks come in pairs, where one statement stores a value (a per-row checksum in
' No_CheckSumPAF, or the row count in CheckSumTabela) and a matching select recomputes it, so each
' pair must be changed together. No method executes anything or keeps state.
Imports System.Text
Imports BriviLio.Valor.Comum

Friend Class LogSincronizacaoDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sql As New StringBuilder

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Text filters are skipped when empty or blank, and a Nothing string raises
    ''' NullReferenceException at Trim. They compare the uppercased column with LIKE against the
    ''' bound value, so the caller supplies any wildcards and must pass an uppercase pattern for the
    ''' match to ignore case.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional DsChave As String = "",
                                               Optional DsEvento As String = "",
                                               Optional HrSincronizacaoInicial As Date = Nothing,
                                               Optional HrSincronizacaoFinal As Date = Nothing,
                                               Optional IdSincronizacao As Integer = 0,
                                               Optional NmTabela As String = "") As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacao.Ds_Chave,")
        sql.AppendLine("       LogSincronizacao.Ds_Evento,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Id_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Nm_Tabela,")
        sql.AppendLine("       LogSincronizacao.Nm_UsuarioDB,")
        ' No_BinaryChecksum is a stored column, separate from the No_CheckSum value that
        ' BINARY_CHECKSUM(*) computes two lines below.
        sql.AppendLine("       LogSincronizacao.No_BinaryChecksum,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizou,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacao")

        Dim temWhere As Boolean


        If DsChave.Trim <> "" Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LogSincronizacao.Ds_Chave) Like @DsChave")
        End If

        If DsEvento.Trim <> "" Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LogSincronizacao.Ds_Evento) Like @DsEvento")
        End If

        ' Visual Basic's And evaluates both sides, and the range is added only when both dates
        ' differ from the Date default; with only the start date set, no time filter is written.
        ' BETWEEN includes both ends, so rows stamped exactly at either bound are returned.
        If HrSincronizacaoInicial <> Nothing And HrSincronizacaoFinal <> Nothing Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacao.Hr_Sincronizacao Between @HrSincronizacaoInicial AND @HrSincronizacaoFinal")
        End If

        If IdSincronizacao <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacao.Id_Sincronizacao=@IdSincronizacao")
        End If

        If NmTabela.Trim <> "" Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Upper(LogSincronizacao.Nm_Tabela) Like @NmTabela")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Looks up one row by Id with the full column list and the computed checksum. An Id of 0
    ''' writes no WHERE and returns every row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef IdSincronizacao As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacao.Ds_Chave,")
        sql.AppendLine("       LogSincronizacao.Ds_Evento,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Id_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Nm_Tabela,")
        sql.AppendLine("       LogSincronizacao.Nm_UsuarioDB,")
        sql.AppendLine("       LogSincronizacao.No_BinaryChecksum,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizou,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacao")

        Dim temWhere As Boolean

        If IdSincronizacao <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacao.Id_Sincronizacao=@IdSincronizacao")
        End If


        Return sql.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter without the computed checksum. Id_Sincronizacao comes first in this
    ''' column list, so code reading columns by position cannot reuse the positions from
    ''' _obterSQLSelect.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef IdSincronizacao As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       LogSincronizacao.Id_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Ds_Chave,")
        sql.AppendLine("       LogSincronizacao.Ds_Evento,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizacao,")
        sql.AppendLine("       LogSincronizacao.Nm_Tabela,")
        sql.AppendLine("       LogSincronizacao.Nm_UsuarioDB,")
        sql.AppendLine("       LogSincronizacao.No_BinaryChecksum,")
        sql.AppendLine("       LogSincronizacao.Hr_Sincronizou")
        sql.AppendLine("FROM   LogSincronizacao")

        Dim temWhere As Boolean

        If IdSincronizacao <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacao.Id_Sincronizacao=@IdSincronizacao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns only the computed No_CheckSum for the given Id, or one value per row when the Id is
    ''' 0.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef IdSincronizacao As Integer) As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   LogSincronizacao")

        Dim temWhere As Boolean


        If IdSincronizacao <> 0 Then
            If temWhere = False Then
                sql.AppendLine("WHERE    ")
                temWhere = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("LogSincronizacao.Id_Sincronizacao=@IdSincronizacao")
        End If

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Takes all eight columns from parameters, the Id included. No_BinaryChecksum and
    ''' Hr_Sincronizou are written only here, because the update leaves them alone.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sql As New StringBuilder

        sql.AppendLine("INSERT INTO LogSincronizacao")
        sql.AppendLine("           (Ds_Chave")
        sql.AppendLine("           ,Ds_Evento")
        sql.AppendLine("           ,Hr_Sincronizacao")
        sql.AppendLine("           ,Id_Sincronizacao")
        sql.AppendLine("           ,Nm_Tabela")
        sql.AppendLine("           ,Nm_UsuarioDB")
        sql.AppendLine("           ,No_BinaryChecksum")
        sql.AppendLine("           ,Hr_Sincronizou)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Ds_Chave")
        sql.AppendLine("           ,@Ds_Evento")
        sql.AppendLine("           ,@Hr_Sincronizacao")
        sql.AppendLine("           ,@Id_Sincronizacao")
        sql.AppendLine("           ,@Nm_Tabela")
        sql.AppendLine("           ,@Nm_UsuarioDB")
        sql.AppendLine("           ,@No_BinaryChecksum")
        sql.AppendLine("           ,@Hr_Sincronizou)")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Changes the four descriptive columns of one row and leaves Nm_UsuarioDB, No_BinaryChecksum,
    ''' Hr_Sincronizou and No_CheckSumPAF untouched. These four columns feed the per-row checksum,
    ''' so after this runs the stored No_CheckSumPAF can stop matching until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL is run for the same Id.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update LogSincronizacao")
        sql.AppendLine("SET    Ds_Chave = @Ds_Chave")
        sql.AppendLine("      ,Ds_Evento = @Ds_Evento")
        sql.AppendLine("      ,Hr_Sincronizacao = @Hr_Sincronizacao")
        sql.AppendLine("      ,Nm_Tabela = @Nm_Tabela")
        sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

        Return sql.ToString
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   LogSincronizacao")
        sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' DATEDIFF with Day counts midnight boundaries crossed, not elapsed time. A row stamped at
    ''' 23:59 seven calendar days ago is deleted at 00:01 today, although only six days and two
    ''' minutes have passed. The statement takes no parameters and removes every qualifying row.
    ''' </summary>
    Friend Shared Function ObterExcluirLogSincronizacaoAntigoSQL() As String
        Dim sql As New StringBuilder
        sql.AppendLine("Delete")
        sql.AppendLine("From LogSincronizacao")
        sql.AppendLine("Where DateDiff(Day, Hr_Sincronizacao, GetDATE()) >= 7")
        Return sql.ToString
    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal followed by Ds_Chave,
    ''' Ds_Evento, Hr_Sincronizacao and Nm_Tabela for one row.
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, so the literal and
    ''' the column list must stay identical in both.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New StringBuilder

        sql.AppendLine("Update LogSincronizacao")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_Chave")
        sql.AppendLine("      ,Ds_Evento")
        sql.AppendLine("      ,Hr_Sincronizacao")
        sql.AppendLine("      ,Nm_Tabela)")
        sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

        Return sql.ToString
    End Function
    ''' <summary>
    ''' Stores the current row count of LogSincronizacao in CheckSumTabela.No_CheckSum, in the row
    ''' whose Nm_Tabela is 'LogSincronizacao'. If that row does not exist, nothing is updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LogSincronizacao)")
        sql.AppendLine("WHERE  Nm_Tabela = 'LogSincronizacao'")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count as Qt_DiferencaCheckSum. With 120 stored
    ''' and 118 rows present it yields -2, and it yields 0 when they agree. If CheckSumTabela has no
    ''' 'LogSincronizacao' row, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'LogSincronizacao') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   LogSincronizacao")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' For one Id, returns the absolute value of the stored No_CheckSumPAF (NULL counted as 0)
    ''' minus a freshly computed checksum over the same literal and columns as the update. No row
    ''' comes back when the Id does not exist.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sql As New StringBuilder

        sql.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ds_Chave")
        sql.AppendLine("      ,Ds_Evento")
        sql.AppendLine("      ,Hr_Sincronizacao")
        sql.AppendLine("      ,Nm_Tabela)")
        sql.AppendLine("FROM   LogSincronizacao")
        sql.AppendLine("WHERE  Id_Sincronizacao = @Id_Sincronizacao")

        Return sql.ToString
    End Function
End Class
