Friend Class FiltroRelatorioDALSQL

#Region "Select"

    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim _strSQLSelect As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        _strSQLSelect.AppendLine("FROM " & _
                                 "   SequenciadorGeral, Parametro  ")
        _strSQLSelect.AppendLine("WHERE  Nm_Atributo = 'Cd_FiltroRelatorio'")
        ' The UPDATE runs after the SELECT in the same batch, so the returned key uses the value
        ' before the increment and the next call gets the following number; reversing the two
        ' statements would leave the first counter value unused.
        _strSQLSelect.AppendLine("UPDATE SequenciadorGeral ")
        _strSQLSelect.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        _strSQLSelect.AppendLine("WHERE  Nm_Atributo = 'Cd_FiltroRelatorio'")

        Return _strSQLSelect.ToString()


    End Function
    ''' <summary>
    ''' Empty or whitespace-only strings add no filter because of Trim, but passing Nothing for
    ''' either string makes the Trim call raise a NullReferenceException. Example: CdFiltroRelatorio
    ''' 0 and NmFiltroRelatorio "VEND%" give a WHERE with only the name filter.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFiltroRelatorio As Integer = 0, Optional ByVal DsFiltroRelatorio As String = "", Optional ByVal NmFiltroRelatorio As String = "") As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Cd_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ic_Sincronizado,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Nm_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")
        'Monta a cláusula Where
        If CdFiltroRelatorio <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FiltroRelatorio.Cd_FiltroRelatorio=@CdFiltroRelatorio")
        End If
        If DsFiltroRelatorio.Trim <> "" Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            ' Only the column is uppercased and no wildcards are added here; any % or _ must come
            ' in the bound value itself for the match to be partial.
            _strSQLSelect.AppendLine("Upper(FiltroRelatorio.Ds_FiltroRelatorio) Like @DsFiltroRelatorio")
        End If
        If NmFiltroRelatorio.Trim <> "" Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("Upper(FiltroRelatorio.Nm_FiltroRelatorio) Like @NmFiltroRelatorio")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Reads one filter by its code, together with the checksum. The code is ByRef but only read,
    ''' and zero drops the WHERE, so every row is returned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdFiltroRelatorio As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Cd_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ic_Sincronizado,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Nm_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")
        'Monta a cláusula Where
        If CdFiltroRelatorio <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FiltroRelatorio.Cd_FiltroRelatorio=@CdFiltroRelatorio")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Uses the same columns without the checksum, which is enough to test whether a code exists.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdFiltroRelatorio As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Cd_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ds_FiltroRelatorio,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Ic_Sincronizado,")
        _strSQLSelect.AppendLine("       FiltroRelatorio.Nm_FiltroRelatorio")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")
        'Monta a cláusula Where
        If CdFiltroRelatorio <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FiltroRelatorio.Cd_FiltroRelatorio=@CdFiltroRelatorio")
        End If

        Return _strSQLSelect.ToString()

    End Function
    ''' <summary>
    ''' Returns only the checksum for the code, computed over the same table as the No_CheckSum of
    ''' the select builders, so an unchanged row yields the same value.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFiltroRelatorio As Integer) As String

        Dim _strSQLSelect As New Text.StringBuilder
        Dim _Where As Boolean

        'Gerando consulta que será satisfeita
        _strSQLSelect.AppendLine("SELECT ")
        _strSQLSelect.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")
        'Monta a cláusula Where
        If CdFiltroRelatorio <> 0 Then
            If Not _Where Then
                _strSQLSelect.AppendLine("WHERE    ")
                _Where = True
            Else
                _strSQLSelect.AppendLine("         And ")
            End If
            _strSQLSelect.AppendLine("FiltroRelatorio.Cd_FiltroRelatorio=@CdFiltroRelatorio")
        End If

        Return _strSQLSelect.ToString()

    End Function

#End Region

#Region "Insert"

    Friend Shared Function _consultarSQLInsert() As String

        Dim _strSQLInsert As New Text.StringBuilder

        'Gerando consulta que será satisfeita

        _strSQLInsert.AppendLine("INSERT INTO FiltroRelatorio")
        ' The key column is inserted from a parameter, so the caller must bind a value, such as
        ' the one _consultarSQLSelectIdentificador returns.
        _strSQLInsert.AppendLine("           (Cd_FiltroRelatorio")
        _strSQLInsert.AppendLine("           ,Ds_FiltroRelatorio")
        _strSQLInsert.AppendLine("           ,Ic_Sincronizado")
        _strSQLInsert.AppendLine("           ,Nm_FiltroRelatorio)")
        _strSQLInsert.AppendLine("VALUES")
        _strSQLInsert.AppendLine("           (@Cd_FiltroRelatorio")
        _strSQLInsert.AppendLine("           ,@Ds_FiltroRelatorio")
        _strSQLInsert.AppendLine("           ,@Ic_Sincronizado")
        _strSQLInsert.AppendLine("           ,@Nm_FiltroRelatorio)")

        Return _strSQLInsert.ToString()

    End Function

#End Region

#Region "Update"

    Friend Shared Function _consultarSQLUpdate() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLUpdate.AppendLine("Update FiltroRelatorio")
        ' Cd_FiltroRelatorio appears only in WHERE, so the key cannot be changed through this
        ' statement.
        _strSQLUpdate.AppendLine("SET    Ds_FiltroRelatorio = @Ds_FiltroRelatorio")
        _strSQLUpdate.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        _strSQLUpdate.AppendLine("      ,Nm_FiltroRelatorio = @Nm_FiltroRelatorio")
        _strSQLUpdate.AppendLine("WHERE  Cd_FiltroRelatorio = @Cd_FiltroRelatorio")

        Return _strSQLUpdate.ToString()

    End Function

#End Region

#Region "Delete"
    Friend Shared Function _consultarSQLDelete() As String

        Dim _strSQLDelete As New Text.StringBuilder

        'Gerando consulta que será satisfeita
        _strSQLDelete.AppendLine("DELETE ")
        _strSQLDelete.AppendLine("FROM   FiltroRelatorio")
        _strSQLDelete.AppendLine("WHERE  Cd_FiltroRelatorio = @Cd_FiltroRelatorio")

        Return _strSQLDelete.ToString()

    End Function

#End Region

#Region "PAF"
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        _strSQLUpdate.AppendLine("Update FiltroRelatorio")
        ' Stores in No_CheckSumPAF a checksum over a fixed leading literal plus the row's
        ' description, sync flag and name. The validation query uses the same literal and column
        ' order, so changing either side alone changes the difference it returns.
        _strSQLUpdate.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ds_FiltroRelatorio")
        _strSQLUpdate.AppendLine("      ,Ic_Sincronizado")
        _strSQLUpdate.AppendLine("      ,Nm_FiltroRelatorio)")
        _strSQLUpdate.AppendLine("WHERE  Cd_FiltroRelatorio = @Cd_FiltroRelatorio")

        Return _strSQLUpdate.ToString()

    End Function
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim _strSQLUpdate As New Text.StringBuilder

        _strSQLUpdate.AppendLine("UPDATE CheckSumTabela")
        ' Writes the current row count into the CheckSumTabela row named 'FiltroRelatorio'.
        ' Example: 5 filters store 5.
        _strSQLUpdate.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM FiltroRelatorio)")
        _strSQLUpdate.AppendLine("WHERE  Nm_Tabela = 'FiltroRelatorio'")

        Return _strSQLUpdate.ToString()

    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim _strSQLSelect As New Text.StringBuilder

        ' Returns the row count minus the stored value. Example: a stored 5 and one row deleted
        ' without a refresh give 4 - 5 = -1; zero means the count matches the last refresh.
        _strSQLSelect.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        _strSQLSelect.AppendLine("                             FROM   CheckSumTabela")
        _strSQLSelect.AppendLine("                            WHERE  Nm_Tabela = 'FiltroRelatorio') As Qt_DiferencaCheckSum")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")

        Return _strSQLSelect.ToString()

    End Function
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim _strSQLSelect As New Text.StringBuilder

        ' Subtracts the checksum recomputed over the same literal and columns from the absolute
        ' value of the stored one, with a null stored value counting as 0, and returns that
        ' difference for the row of @Cd_FiltroRelatorio. Example: a stored 1000 and a recomputed
        ' 1000 give 0.
        _strSQLSelect.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca',Ds_FiltroRelatorio")
        _strSQLSelect.AppendLine("      ,Ic_Sincronizado")
        _strSQLSelect.AppendLine("      ,Nm_FiltroRelatorio)")
        _strSQLSelect.AppendLine("FROM   FiltroRelatorio")
        _strSQLSelect.AppendLine("WHERE  Cd_FiltroRelatorio = @Cd_FiltroRelatorio")

        Return _strSQLSelect.ToString()

    End Function

#End Region

End Class
