' Builds the SQL Server command texts for the PonVen table and returns them as strings, which the
' caller runs with its own bound parameters. The identifier batch reads a new key from
' SequenciadorGeral and then advances the counter. The select builders add a WHERE condition only
' for filters that are nonzero or nonblank. Insert, update and delete address one row by
' Cd_PessoaUsuaria and Cd_PonVen. Two PAF pairs store a per-row checksum and a table row count and
' later check them, so each store statement has to run after a matching change or its check
' reports a difference.
Imports System.Text

Friend Class PonVenDALSQL

    ''' <summary>
    ''' Returns a two-statement batch. The SELECT reads the counter for 'Cd_PonVen' before the
    ''' UPDATE increments it, so the caller gets the value before the increment and the next call
    ''' gets the following one.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String


        Dim SQL As New StringBuilder()

        ' The key is the counter's digits followed by the digits of Parametro.No_BD, read back as
        ' an integer. A counter of 57 with No_BD 3 gives '57' + '3' = '573', so 573. Each extra
        ' counter digit multiplies the key by ten, and the final Convert raises an error once the
        ' joined digits pass the int range.
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial)  + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        ' Parametro is joined without a condition, so one key row is returned for each Parametro
        ' row.
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_PonVen'")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_PonVen'")


        Return SQL.ToString()

    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0,
                                                Optional ByVal CdPessoaUsuaria As Integer = 0,
                                                Optional ByVal CdPonVen As Integer = 0,
                                               Optional ByVal NmPonVen As String = "") As String
        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PonVen.Cd_Caixa,")
        SQL.AppendLine("       PonVen.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PonVen.Cd_PonVen,")
        SQL.AppendLine("       PonVen.Ic_Sincronizado,")
        SQL.AppendLine("       PonVen.Nm_PonVen,")
        ' Styles 103 and 114 render the opening as dd/mm/yyyy and hh:mi:ss:mmm, joined by a space
        ' into one text column.
        SQL.AppendLine("       Convert(Varchar,Dt_Abertura,103) + ' ' + Convert(Varchar,Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        ' BINARY_CHECKSUM(*) spans every column of the joined row, Caixa's included.
        ' _obterNoCheckSumSQLSelect keeps the same join, so the two values stay comparable.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PonVen")
        ' The LEFT JOIN keeps PonVen rows that have no matching Caixa, and for those rows
        ' No_Sequencial comes back NULL.
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = PonVen.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Caixa.Cd_Caixa =PonVen.Cd_Caixa")

        ' The first included filter writes WHERE and sets this flag, and every later filter writes
        ' And. For example, CdPessoaUsuaria 5 and CdPonVen 9 give WHERE
        ' PonVen.Cd_PessoaUsuaria=@CdPessoaUsuaria And PonVen.Cd_PonVen=@CdPonVen.
        Dim ClausulaWhere As Boolean

        If CdCaixa <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdPonVen <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PonVen=@CdPonVen")

        End If

        ' NmPonVen must not be Nothing, because Trim is called on it. A value made only of spaces
        ' counts as no filter.
        If NmPonVen.Trim <> "" Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            ' Only the column is upper-cased, and no % or _ wildcards are added here, so any
            ' wildcards must already be in the bound value.
            SQL.AppendLine("Upper(PonVen.Nm_PonVen) Like @NmPonVen")

        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Uses the same columns and join as _consultarSQLSelect, filtered by the two key parts. The
    ''' ByRef arguments are only read, and an argument of 0 drops its condition.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdPonVen As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PonVen.Cd_Caixa,")
        SQL.AppendLine("       PonVen.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PonVen.Cd_PonVen,")
        SQL.AppendLine("       PonVen.Ic_Sincronizado,")
        SQL.AppendLine("       PonVen.Nm_PonVen,")
        SQL.AppendLine("       Convert(Varchar,Dt_Abertura,103) + ' ' + Convert(Varchar,Hr_Abertura,114) As Ds_Abertura,")
        SQL.AppendLine("       Caixa.No_Sequencial,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PonVen")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = PonVen.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Caixa.Cd_Caixa =PonVen.Cd_Caixa")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdPonVen <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PonVen=@CdPonVen")

        End If


        Return SQL.ToString()

    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdPonVen As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       PonVen.Cd_PessoaUsuaria,")
        SQL.AppendLine("       PonVen.Cd_Caixa,")
        SQL.AppendLine("       PonVen.Cd_PonVen,")
        SQL.AppendLine("       PonVen.Ic_Sincronizado,")
        SQL.AppendLine("       PonVen.Nm_PonVen")
        SQL.AppendLine("FROM   PonVen")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If CdPonVen <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PonVen=@CdPonVen")
        End If

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns only the checksum, computed over the same join as the select builders. A No_CheckSum
    ''' read earlier can be compared with it to see whether the row changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdPessoaUsuaria As Integer, ByRef CdPonVen As Integer) As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   PonVen")
        SQL.AppendLine("       LEFT JOIN Caixa On Caixa.Cd_PessoaUsuaria = PonVen.Cd_PessoaUsuaria")
        SQL.AppendLine("       And Caixa.Cd_Caixa =PonVen.Cd_Caixa")

        Dim ClausulaWhere As Boolean

        If CdPessoaUsuaria <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If CdPonVen <> 0 Then
            If Not ClausulaWhere Then
                SQL.AppendLine("WHERE    ")
                ClausulaWhere = True
            Else
                SQL.AppendLine("         And ")
            End If

            SQL.AppendLine("PonVen.Cd_PonVen=@CdPonVen")

        End If


        Return SQL.ToString()

    End Function


    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("INSERT INTO PonVen")
        SQL.AppendLine("           (Cd_Caixa")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_PonVen")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_PonVen)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Caixa")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_PonVen")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_PonVen)")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' The key pair picks the row and is never changed here. If Cd_Caixa, Ic_Sincronizado or
    ''' Nm_PonVen changes value, the stored PAF row checksum stops matching until
    ''' _selectUpDateCheckSumDeRegistroPAFSQL runs for the same key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update PonVen")
        SQL.AppendLine("SET    Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_PonVen = @Nm_PonVen")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_PonVen = @Cd_PonVen")

        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' When a row is removed, the count held in CheckSumTabela is one too high until
    ''' _selectUpDateCheckSumDeTabelaPAFSQL runs.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   PonVen")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_PonVen = @Cd_PonVen")


        Return SQL.ToString()

    End Function


    ''' <summary>
    ''' Stores a checksum of a fixed literal plus Cd_Caixa, Ic_Sincronizado and Nm_PonVen.
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes it with the same literal and columns, so
    ''' the two lists must be edited together.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("Update PonVen")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Caixa")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_PonVen)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_PonVen = @Cd_PonVen")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Saves the current PonVen row count. If CheckSumTabela has no 'PonVen' row, the UPDATE
    ''' changes nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM PonVen)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'PonVen'")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count. Stored 10 with 12 rows now gives 2, and 0
    ''' means no net change. If the 'PonVen' row is missing, the subquery is NULL and so is the
    ''' result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'PonVen') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   PonVen")


        Return SQL.ToString()

    End Function

    ''' <summary>
    ''' Returns the stored checksum minus the recomputed one: 0 when the three columns hash as they
    ''' did when stored, and NULL when No_ChecksumPAF was never set. BINARY_CHECKSUM can collide, so
    ''' a result of 0 does not prove the values are unchanged.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New StringBuilder()

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_Caixa")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_PonVen)")
        SQL.AppendLine("FROM   PonVen")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_PonVen = @Cd_PonVen")


        Return SQL.ToString()

    End Function
End Class
