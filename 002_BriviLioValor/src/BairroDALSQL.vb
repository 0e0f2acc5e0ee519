' Builds the SQL text for the Bairro table as plain strings; nothing is run here, and each value a
' caller supplies travels as a named parameter that the caller must bind on its own command. The
' select builders share one pattern: a fixed column list, then a WHERE clause built only from
' filters that are non-zero or non-blank, with a local Boolean choosing between WHERE and And. The
' read queries join Cidade so each row carries its city name and a BINARY_CHECKSUM of the joined
' row. The PAF builders store a row count or a per-row hash and later subtract the stored value
' from the current one.
Imports System
Imports System.Text

''' <summary>
''' Every member is Shared and returns a String, so callers use the class without creating an
''' instance.
''' </summary>
Friend Class BairroDALSQL

#Region " Declaração de Métodos SQL "

    ''' <summary>
    ''' Returns a two-statement batch: the SELECT yields the identifier and the UPDATE then moves
    ''' the shared counter on, so the caller has to run both statements together, in this order, to
    ''' get a value and reserve it.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim StrSQL As New StringBuilder()
        ' The identifier comes from joining two numbers as text, not from adding them: a
        ' No_Sequencial of 42 and a No_BD of 7 give '42' + '7' = '427', which becomes 427. The
        ' joined digits must fit in an integer, or Convert fails in SQL Server.
        StrSQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        StrSQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        StrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Bairro'")
        ' The increment comes after the read, so this call returns the current counter value and
        ' the next call builds its identifier from the value one higher.
        StrSQL.AppendLine("UPDATE SequenciadorGeral ")
        StrSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        StrSQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Bairro'")

        Return StrSQL.ToString

    End Function


    ''' <summary>
    ''' An Integer parameter defaulted to Nothing is 0 in VB, so 0 means "no filter" for both codes,
    ''' and an empty name means the same for the name filters.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBairro As Integer = Nothing,
                                            Optional ByVal NmBairro As String = "",
                                            Optional ByVal CdCidade As Integer = Nothing,
                                            Optional ByVal NmCidade As String = "") As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Bairro.Cd_Bairro,")
        StrSQL.AppendLine("       Bairro.Cd_Cidade,")
        StrSQL.AppendLine("       Bairro.Ic_Sincronizado,")
        StrSQL.AppendLine("       Bairro.Nm_Bairro,")
        StrSQL.AppendLine("       Cidade.Nm_Cidade,")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Bairro")
        StrSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Bairro.Cd_Cidade")

        ' The flag starts False, so the first filter that applies writes WHERE and each later one
        ' writes And. This keeps the SQL to a single WHERE whichever filters are set.
        Dim Where As Boolean

        ' Trace: CdBairro 5, NmBairro "", CdCidade 3, NmCidade "" gives WHERE
        ' Bairro.Cd_Bairro=@CdBairro And Bairro.Cd_Cidade = @CdCidade. When every argument is
        ' empty, no WHERE is written and every Bairro row joined to a Cidade is returned.
        If CdBairro <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Bairro.Cd_Bairro=@CdBairro")

        End If

        ' Trim is called on the argument, so callers must pass a string rather than Nothing. A
        ' name made only of spaces counts as blank and adds no filter.
        If NmBairro.Trim <> "" Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            ' Upper is applied only to the column. The bound @NmBairro value must therefore
            ' already be uppercase to match, and it must carry any % wildcards itself because none
            ' are added here.
            StrSQL.AppendLine("Upper(Bairro.Nm_Bairro) Like @NmBairro")

        End If

        If CdCidade <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Bairro.Cd_Cidade = @CdCidade")

        End If

        If NmCidade.Trim <> "" Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Upper(Cidade.Nm_Cidade) Like @NmCidade")

        End If

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' CdBairro is only read even though it is passed ByRef. A value of 0 leaves out the WHERE, and
    ''' the text then matches every row rather than one.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBairro As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Bairro.Cd_Bairro,")
        StrSQL.AppendLine("       Bairro.Cd_Cidade,")
        StrSQL.AppendLine("       Bairro.Ic_Sincronizado,")
        StrSQL.AppendLine("       Bairro.Nm_Bairro,")
        StrSQL.AppendLine("       Cidade.Nm_Cidade,")
        ' The same expression with the same FROM and JOIN appears in _obterNoCheckSumSQLSelect.
        ' Both must keep identical column sources, or the two No_CheckSum values for one row will
        ' not be equal.
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Bairro")
        StrSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Bairro.Cd_Cidade")

        Dim Where As Boolean

        If CdBairro <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Bairro.Cd_Bairro=@CdBairro")

        End If

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' This query has no join to Cidade and no checksum, so it still finds a Bairro row whose
    ''' Cd_Cidade has no matching Cidade, which the joined selects would drop.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBairro As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       Bairro.Cd_Bairro,")
        StrSQL.AppendLine("       Bairro.Cd_Cidade,")
        StrSQL.AppendLine("       Bairro.Ic_Sincronizado,")
        StrSQL.AppendLine("       Bairro.Nm_Bairro")
        StrSQL.AppendLine("FROM   Bairro")

        Dim Where As Boolean

        If CdBairro <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Bairro.Cd_Bairro=@CdBairro")

        End If


        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Returns only the checksum of the joined row. A caller can compare it with the No_CheckSum
    ''' read earlier through _obterSQLSelect to see whether the row or its city changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBairro As Integer) As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT ")
        StrSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        StrSQL.AppendLine("FROM   Bairro")
        StrSQL.AppendLine("       INNER JOIN Cidade On Cidade.Cd_Cidade = Bairro.Cd_Cidade")

        Dim Where As Boolean

        If CdBairro <> 0 Then

            If Where = False Then
                StrSQL.AppendLine("WHERE    ")
                Where = True
            Else
                StrSQL.AppendLine("         And ")
            End If

            StrSQL.AppendLine("Bairro.Cd_Bairro=@CdBairro")

        End If


        Return StrSQL.ToString

    End Function

    Friend Shared Function _consultarSQLInsert() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("INSERT INTO Bairro")
        StrSQL.AppendLine("           (Cd_Bairro")
        StrSQL.AppendLine("           ,Cd_Cidade")
        StrSQL.AppendLine("           ,Ic_Sincronizado")
        StrSQL.AppendLine("           ,Nm_Bairro)")
        StrSQL.AppendLine("VALUES")
        StrSQL.AppendLine("           (@Cd_Bairro")
        StrSQL.AppendLine("           ,@Cd_Cidade")
        StrSQL.AppendLine("           ,@Ic_Sincronizado")
        StrSQL.AppendLine("           ,@Nm_Bairro)")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Cd_Bairro appears only in the WHERE, so an update can move a Bairro to another city or
    ''' rename it but never changes its key.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("Update Bairro")
        StrSQL.AppendLine("SET    Cd_Cidade = @Cd_Cidade")
        StrSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Bairro = @Nm_Bairro")
        StrSQL.AppendLine("WHERE  Cd_Bairro = @Cd_Bairro")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Deletes by key alone, so at most the rows with that Cd_Bairro are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("DELETE ")
        StrSQL.AppendLine("FROM   Bairro")
        StrSQL.AppendLine("WHERE  Cd_Bairro = @Cd_Bairro")

        Return StrSQL.ToString

    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("Update Bairro")
        StrSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_Cidade")
        StrSQL.AppendLine("      ,Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Bairro")
        StrSQL.AppendLine("WHERE  Cd_Bairro = @Cd_Bairro")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' Stores the current Bairro row count as that table's entry in CheckSumTabela. The stored
    ''' value is a count, not a hash.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("UPDATE CheckSumTabela")
        StrSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Bairro)")
        StrSQL.AppendLine("WHERE  Nm_Tabela = 'Bairro'")

        Return StrSQL.ToString

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        ' Current count minus stored count: 10 stored and 12 rows now gives 2, and 0 means the
        ' count is unchanged. If CheckSumTabela has no 'Bairro' row, the subquery is NULL and so
        ' is the result.
        StrSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        StrSQL.AppendLine("                             FROM   CheckSumTabela")
        StrSQL.AppendLine("                            WHERE  Nm_Tabela = 'Bairro') As Qt_DiferencaCheckSum")
        StrSQL.AppendLine("FROM   Bairro")

        Return StrSQL.ToString

    End Function

    ''' <summary>
    ''' This is the counterpart of _selectUpDateCheckSumDeRegistroPAFSQL, read back by subtracting
    ''' the freshly computed hash from the stored one.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim StrSQL As New StringBuilder()

        StrSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_Cidade")
        StrSQL.AppendLine("      ,Ic_Sincronizado")
        StrSQL.AppendLine("      ,Nm_Bairro")
        StrSQL.AppendLine("WHERE  Cd_Bairro = @Cd_Bairro")

        Return StrSQL.ToString

    End Function

#End Region

End Class
