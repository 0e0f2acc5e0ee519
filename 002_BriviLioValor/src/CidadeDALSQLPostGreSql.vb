''' <summary>
''' Builds the SQL text for reading and writing the Cidade table, joined to UF where state data is
''' needed; nothing here runs a query. Each shared function returns a string whose @-named
''' parameters the caller must bind before executing it. The filtered queries share one pattern: a
''' PrimeiroWhere flag decides whether a condition opens with WHERE or continues with And. The last
''' four functions pair up. One stores a per-row or whole-table check value, and its validating
''' partner subtracts the stored value from a fresh one, so a result of zero means the data has not
''' changed since it was stored.
''' </summary>
Friend Class CidadeDALSQLPostGreSql

    ''' <summary>
    ''' Returns a two-statement batch. The SELECT reads the current counter for 'Cd_Cidade' before
    ''' the UPDATE increments it, so the number handed back is built from the pre-increment value.
    ''' The counter's digits are joined as text to Parametro.No_BD's digits and cast to int, e.g.
    ''' counter 12 and No_BD 3 give "12" || "3" = 123. The next call then uses 13.
    ''' </summary>
    Friend Overloads Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("Select Cast(Cast(SequenciadorGeral.No_Sequencial As Varchar) || Cast(Parametro.No_BD As Varchar) As int) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Cidade';")

        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_Cidade'")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLSelect(Optional CdCidade As Integer = 0, Optional CdUF As Integer = 0, Optional NmCidade As String = "", Optional DsSiglaUF As String = "") As String
        Dim SQL As New Text.StringBuilder
        ' False until the first active filter writes WHERE; later filters write And. For example,
        ' CdUF = 5 with NmCidade "SAO%" yields "WHERE Cidade.Cd_UF=@CdUF And
        ' Upper(Cidade.Nm_Cidade) Like @NmCidade".
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Nm_UF")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")
        If CdCidade <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If
        If CdUF <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_UF=@CdUF")
        End If
        ' Passing Nothing instead of a string raises NullReferenceException on Trim; only a blank
        ' or whitespace value skips the filter.
        If NmCidade.Trim <> "" Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Only the column is upper-cased, so the bound @NmCidade value must already be upper
            ' case and carry any % wildcards for a partial match.
            SQL.AppendLine("Upper(Cidade.Nm_Cidade) Like @NmCidade")
        End If
        If DsSiglaUF.Trim <> "" Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Upper(UF.Ds_SiglaUF) Like @DsSiglaUF")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Produces the same columns and join as _consultarSQLSelect but filters only by key. CdCidade
    ''' is ByRef yet never changed, and a value of 0 leaves the query unfiltered.
    ''' </summary>
    Friend Overloads Shared Function _obterSQLSelect(ByRef CdCidade As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade,")
        SQL.AppendLine("       UF.Ds_SiglaUF,")
        SQL.AppendLine("       UF.Nm_UF")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")
        If CdCidade <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Unlike _obterSQLSelect, this query has no join with UF. A city whose Cd_UF has no matching
    ''' UF row is still returned here, while the inner join in the other selects would drop it.
    ''' </summary>
    Friend Overloads Shared Function _existeSQLSelect(ByRef CdCidade As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Cidade.Cd_Cidade,")
        SQL.AppendLine("       Cidade.Cd_CidadeIBGE,")
        SQL.AppendLine("       Cidade.Cd_EpFinal,")
        SQL.AppendLine("       Cidade.Cd_EpInicial,")
        SQL.AppendLine("       Cidade.Cd_UF,")
        SQL.AppendLine("       Cidade.Ic_Sincronizado,")
        SQL.AppendLine("       Cidade.Nm_Cidade")
        SQL.AppendLine("FROM   Cidade")
        If CdCidade <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns one No_CheckSum column computed over the joined Cidade and UF columns of the keyed
    ''' row, so a change to either table's row changes the value.
    ''' </summary>
    Friend Overloads Shared Function _obterNoCheckSumSQLSelect(ByRef CdCidade As Integer) As String
        Dim SQL As New Text.StringBuilder
        Dim PrimeiroWhere As Boolean
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("       INNER JOIN UF On UF.Cd_UF = Cidade.Cd_UF")
        If CdCidade <> 0 Then
            If PrimeiroWhere = False Then
                SQL.AppendLine("WHERE    ")
                PrimeiroWhere = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("Cidade.Cd_Cidade=@CdCidade")
        End If

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLInsert() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("INSERT INTO Cidade")
        SQL.AppendLine("           (Cd_Cidade")
        SQL.AppendLine("           ,Cd_CidadeIBGE")
        SQL.AppendLine("           ,Cd_EpFinal")
        SQL.AppendLine("           ,Cd_EpInicial")
        SQL.AppendLine("           ,Cd_UF")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_Cidade)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Cidade")
        SQL.AppendLine("           ,@Cd_CidadeIBGE")
        SQL.AppendLine("           ,@Cd_EpFinal")
        SQL.AppendLine("           ,@Cd_EpInicial")
        SQL.AppendLine("           ,@Cd_UF")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_Cidade)")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLUpdate() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update Cidade")
        SQL.AppendLine("SET    Cd_CidadeIBGE = @Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal = @Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial = @Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF = @Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade = @Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _consultarSQLDelete() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("Update Cidade")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The value stored for 'Cidade' in CheckSumTabela is a row count, not a hash, so it detects
    ''' added or removed rows but not edited ones.
    ''' </summary>
    Friend Overloads Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Cidade")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Cidade'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count as Qt_DiferencaCheckSum. For example,
    ''' 120 rows stored followed by one insert without re-running the update gives 1, and a delete
    ''' gives -1.
    ''' </summary>
    Friend Overloads Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New Text.StringBuilder

        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'Cidade') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM Cidade")

        Return SQL.ToString

    End Function

    Friend Overloads Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Cd_CidadeIBGE")
        SQL.AppendLine("      ,Cd_EpFinal")
        SQL.AppendLine("      ,Cd_EpInicial")
        SQL.AppendLine("      ,Cd_UF")
        SQL.AppendLine("      ,Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_Cidade")
        SQL.AppendLine("WHERE  Cd_Cidade = @Cd_Cidade")

        Return SQL.ToString

    End Function

End Class
