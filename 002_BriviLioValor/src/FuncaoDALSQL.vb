Friend Class FuncaoDALSQL

#Region " Procedures de Funcao "
    ''' <summary>
    ''' The batch reads the counter row for 'Nm_Funcao' and then increments it, so the value
    ''' returned is the pre-increment one; with the counter at 41 the caller reads 41 and the next
    ''' call reads 42. Swapping the two statements would return the already-bumped value.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim strSQL As New System.Text.StringBuilder

        strSQL.AppendLine("Select  SequenciadorGeral.No_Sequencial")
        strSQL.AppendLine("FROM    SequenciadorGeral")
        strSQL.AppendLine("WHERE   Nm_Atributo = 'Nm_Funcao'")

        strSQL.AppendLine("UPDATE SequenciadorGeral ")
        strSQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        strSQL.AppendLine("WHERE  Nm_Atributo = 'Nm_Funcao'")

        Return strSQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdFuncao As Integer = 0) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Funcao.Cd_Funcao,")
        strSQL.AppendLine("       Funcao.Ic_Sincronizado,")
        strSQL.AppendLine("       Funcao.Nm_Funcao,")
        strSQL.AppendLine("       Funcao.Tx_AdicionalPericulosidade,")
        strSQL.AppendLine("       Funcao.Vl_Salario,")
        ' BINARY_CHECKSUM(*) hashes all columns of each row, so a caller can keep No_CheckSum and
        ' later compare it with the value from _obterNoCheckSumSQLSelect to see whether the row
        ' changed.
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Funcao")
        ' The flag starts False and only one optional condition exists, so the And branch is not
        ' reached here; each added condition would use the same test to pick WHERE or And.
        Dim blnEncontrouWhere As Boolean
        If CdFuncao <> 0 Then
            If Not blnEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                blnEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Funcao.Cd_Funcao=@CdFuncao")
        End If


        Return strSQL.ToString()
    End Function

    Friend Shared Function _obterSQLSelect(ByRef CdFuncao As Integer) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Funcao.Cd_Funcao,")
        strSQL.AppendLine("       Funcao.Ic_Sincronizado,")
        strSQL.AppendLine("       Funcao.Nm_Funcao,")
        strSQL.AppendLine("       Funcao.Tx_AdicionalPericulosidade,")
        strSQL.AppendLine("       Funcao.Vl_Salario,")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Funcao")
        Dim blnEncontrouWhere As Boolean
        If CdFuncao <> 0 Then
            If Not blnEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                blnEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Funcao.Nm_Funcao LIKE @NmFuncao")
        End If


        Return strSQL.ToString()
    End Function

    Friend Shared Function _existeSQLSelect(ByRef CdFuncao As Integer) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       Funcao.Cd_Funcao,")
        strSQL.AppendLine("       Funcao.Ic_Sincronizado,")
        strSQL.AppendLine("       Funcao.Nm_Funcao,")
        strSQL.AppendLine("       Funcao.Tx_AdicionalPericulosidade,")
        strSQL.AppendLine("       Funcao.Vl_Salario")
        strSQL.AppendLine("FROM   Funcao")
        Dim blnEncontrouWhere As Boolean
        If CdFuncao <> 0 Then
            If Not blnEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                blnEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Funcao.Cd_Funcao=@CdFuncao")
        End If

        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Returns only the checksum for the filtered rows, which is cheaper to fetch when only a
    ''' change check is needed.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdFuncao As Integer) As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT ")
        strSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        strSQL.AppendLine("FROM   Funcao")
        Dim blnEncontrouWhere As Boolean
        If CdFuncao <> 0 Then
            If Not blnEncontrouWhere Then
                strSQL.AppendLine("WHERE    ")
                blnEncontrouWhere = True
            Else
                strSQL.AppendLine("         And ")
            End If
            strSQL.AppendLine("Funcao.Cd_Funcao=@CdFuncao")
        End If

        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' The caller supplies Cd_Funcao explicitly; this statement does not generate a key.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("INSERT INTO Funcao")
        strSQL.AppendLine("           (Cd_Funcao")
        strSQL.AppendLine("           ,Ic_Sincronizado")
        strSQL.AppendLine("           ,Nm_Funcao")
        strSQL.AppendLine("           ,Tx_AdicionalPericulosidade")
        strSQL.AppendLine("           ,Vl_Salario)")
        strSQL.AppendLine("VALUES")
        strSQL.AppendLine("           (@Cd_Funcao")
        strSQL.AppendLine("           ,@Ic_Sincronizado")
        strSQL.AppendLine("           ,@Nm_Funcao")
        strSQL.AppendLine("           ,@Tx_AdicionalPericulosidade")
        strSQL.AppendLine("           ,@Vl_Salario)")
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' All non-key columns are overwritten and the key appears only in the WHERE clause, so a
    ''' record's code cannot change through this statement; a code with no row updates nothing and
    ''' raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("Update Funcao")
        strSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Funcao = @Nm_Funcao")
        strSQL.AppendLine("      ,Tx_AdicionalPericulosidade = @Tx_AdicionalPericulosidade")
        strSQL.AppendLine("      ,Vl_Salario = @Vl_Salario")
        strSQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        Return strSQL.ToString()
    End Function

    Friend Shared Function _consultarSQLDelete() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("DELETE ")
        strSQL.AppendLine("FROM   Funcao")
        strSQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        Return strSQL.ToString()
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("Update Funcao")
        strSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Funcao")
        strSQL.AppendLine("      ,Tx_AdicionalPericulosidade")
        strSQL.AppendLine("      ,Vl_Salario")
        strSQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Writes the current row count of Funcao into the 'Funcao' row of CheckSumTabela; Count(*) is
    ''' never NULL, so IsNull leaves the value as counted.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("UPDATE CheckSumTabela")
        strSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Funcao)")
        strSQL.AppendLine("WHERE  Nm_Tabela = 'Funcao'")
        Return strSQL.ToString()
    End Function

    ''' <summary>
    ''' Current count minus stored count: 12 rows now against 10 stored gives 2, and 0 means the
    ''' count matches the last run of _selectUpDateCheckSumDeTabelaPAFSQL; if CheckSumTabela has no
    ''' 'Funcao' row, the subquery and the difference are NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        strSQL.AppendLine("                             FROM   CheckSumTabela")
        strSQL.AppendLine("                            WHERE  Nm_Tabela = 'Funcao') As Qt_DiferencaCheckSum")
        strSQL.AppendLine("FROM   Funcao")
        Return strSQL.ToString()
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim strSQL As New System.Text.StringBuilder
        strSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        strSQL.AppendLine("      ,Nm_Funcao")
        strSQL.AppendLine("      ,Tx_AdicionalPericulosidade")
        strSQL.AppendLine("      ,Vl_Salario")
        strSQL.AppendLine("WHERE  Cd_Funcao = @Cd_Funcao")
        Return strSQL.ToString()
    End Function
#End Region

End Class
