Friend Class AtividadeEconomicaDALSQL

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbComando As New System.Text.StringBuilder

        Return sbComando.ToString()
        
    End Function
    
    Friend Shared Function _consultarSQLSelect(Optional CdAtividadeEconomica As String = "") As String
        Dim sbComando As New System.Text.StringBuilder
        
        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AtividadeEconomica.Cd_AtividadeEconomica,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_Sincronizado,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_VendeCombustiveis,")
        sbComando.AppendLine("       AtividadeEconomica.Nm_AtividadeEconomica,")
        ' BINARY_CHECKSUM(*) hashes every column of the table row, not only the four listed.
        ' _obterNoCheckSumSQLSelect computes the same expression under the same filter, so the two
        ' values can be compared.
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbComando.AppendLine("FROM   AtividadeEconomica")

        ' Starts False, so the first filter opens the WHERE clause and any filter added after it
        ' would be joined with And.
        Dim blnAdicionouWhere As Boolean
        
        If (CdAtividadeEconomica.Trim()<>"") Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("Upper(AtividadeEconomica.Cd_AtividadeEconomica) Like @CdAtividadeEconomica")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, including the case where an empty code
    ''' returns all rows; the ByRef argument is only read.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAtividadeEconomica As String) As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AtividadeEconomica.Cd_AtividadeEconomica,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_Sincronizado,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_VendeCombustiveis,")
        sbComando.AppendLine("       AtividadeEconomica.Nm_AtividadeEconomica,")
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbComando.AppendLine("FROM   AtividadeEconomica")

        Dim blnAdicionouWhere As Boolean

        If (CdAtividadeEconomica.Trim()<>"") Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("Upper(AtividadeEconomica.Cd_AtividadeEconomica) Like @CdAtividadeEconomica")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Existe"
    ''' <summary>
    ''' Uses the same filter as the other reads but has no checksum column, so only the four stored
    ''' columns of matching rows come back.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAtividadeEconomica As String) As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AtividadeEconomica.Cd_AtividadeEconomica,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_Sincronizado,")
        sbComando.AppendLine("       AtividadeEconomica.Ic_VendeCombustiveis,")
        sbComando.AppendLine("       AtividadeEconomica.Nm_AtividadeEconomica")
        sbComando.AppendLine("FROM   AtividadeEconomica")

        Dim blnAdicionouWhere As Boolean

        If (CdAtividadeEconomica.Trim()<>"") Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("Upper(AtividadeEconomica.Cd_AtividadeEconomica) Like @CdAtividadeEconomica")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Obter NoCheckSum"

    ''' <summary>
    ''' Returns only the checksum for the filtered rows. When it differs from a No_CheckSum read
    ''' earlier, some column of that row has changed in between.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAtividadeEconomica As String) As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbComando.AppendLine("FROM   AtividadeEconomica")

        Dim blnAdicionouWhere As Boolean

        If (CdAtividadeEconomica.Trim()<>"") Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("Upper(AtividadeEconomica.Cd_AtividadeEconomica) Like @CdAtividadeEconomica")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Salvar"

#Region "Inserir"
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("INSERT INTO AtividadeEconomica")
        sbComando.AppendLine("           (Cd_AtividadeEconomica")
        sbComando.AppendLine("           ,Ic_Sincronizado")
        sbComando.AppendLine("           ,Ic_VendeCombustiveis")
        sbComando.AppendLine("           ,Nm_AtividadeEconomica)")
        sbComando.AppendLine("VALUES")
        sbComando.AppendLine("           (@Cd_AtividadeEconomica")
        sbComando.AppendLine("           ,@Ic_Sincronizado")
        sbComando.AppendLine("           ,@Ic_VendeCombustiveis")
        sbComando.AppendLine("           ,@Nm_AtividadeEconomica)")
        Return sbComando.ToString()
	End Function
#End Region

#Region "Atualizar"
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("Update AtividadeEconomica")
        sbComando.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        sbComando.AppendLine("      ,Ic_VendeCombustiveis = @Ic_VendeCombustiveis")
        sbComando.AppendLine("      ,Nm_AtividadeEconomica = @Nm_AtividadeEconomica")
        sbComando.AppendLine("WHERE  Cd_AtividadeEconomica = @Cd_AtividadeEconomica")

        Return sbComando.ToString()
    End Function
#End Region

#End Region

#Region "Remover"
    ''' <summary>
    ''' Deletes by exact code equality, unlike the Like match in the reads; a code with no row
    ''' deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("DELETE ")
        sbComando.AppendLine("FROM   AtividadeEconomica")
        sbComando.AppendLine("WHERE  Cd_AtividadeEconomica = @Cd_AtividadeEconomica")

        Return sbComando.ToString()
    End Function

#End Region

#Region "PAF"

#Region "Update"

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal and the listed columns for
    ''' one row, to be checked by _selectValidarCheckSumDeRegistroPAFSQL. That list must stay in the
    ''' same content and order, because BINARY_CHECKSUM depends on argument order.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("Update AtividadeEconomica")
        sbComando.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sbComando.AppendLine("      ,Ic_VendeCombustiveis")
        sbComando.AppendLine("      ,Nm_AtividadeEconomica")
        sbComando.AppendLine("WHERE  Cd_AtividadeEconomica = @Cd_AtividadeEconomica")

        Return sbComando.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count, not a hash, in the existing CheckSumTabela row named
    ''' 'AtividadeEconomica'; nothing is updated if that row is absent.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("UPDATE CheckSumTabela")
        sbComando.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM AtividadeEconomica)")
        sbComando.AppendLine("WHERE  Nm_Tabela = 'AtividadeEconomica'")

        Return sbComando.ToString()
        
    End Function

#End Region

#Region "Validar"

    ''' <summary>
    ''' Returns the current row count minus the count stored by _selectUpDateCheckSumDeTabelaPAFSQL.
    ''' With 12 stored and 13 present the result is 1, and 0 means no net change in the count. If
    ''' CheckSumTabela has no matching row, the subquery and the result are NULL.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sbComando.AppendLine("                             FROM   CheckSumTabela")
        sbComando.AppendLine("                            WHERE  Nm_Tabela = 'AtividadeEconomica') As Qt_DiferencaCheckSum")
        sbComando.AppendLine("FROM   AtividadeEconomica")

        Return sbComando.ToString()
    End Function

    ''' <summary>
    ''' Subtracts a freshly computed checksum of the same columns from the stored No_ChecksumPAF for
    ''' the given code, so 0 means those columns still hash as stored.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sbComando.AppendLine("      ,Ic_VendeCombustiveis")
        sbComando.AppendLine("      ,Nm_AtividadeEconomica")
        sbComando.AppendLine("WHERE  Cd_AtividadeEconomica = @Cd_AtividadeEconomica")

        Return sbComando.ToString()
    End Function
#End Region

#End Region
End Class
