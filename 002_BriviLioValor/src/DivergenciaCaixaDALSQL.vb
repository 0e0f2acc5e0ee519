' Builds SQL Server statement texts for the DivergenciaCaixa table, one shared function per
' statement, and returns strings that callers run with named parameters they bind themselves. The
' select builders share one filter pattern: each non-zero key argument adds an equality test, the
' first opening WHERE and later ones joined with And, so zero means that column is not filtered.
' Update, delete and the per-row check builders address a row by Cd_Caixa plus
' Cd_TipoDivergenciaCaixa through @Cd_Caixa-style names, while the filtered selects use
' @CdCaixa-style names, so the caller must bind the spelling that matches the statement it runs.
' Separate builders keep a per-row and a per-table check value in step with the data.
Imports BriviLio.Valor.Comum
Imports System.Text

Class DivergenciaCaixaDALSQL

#Region " Métodos SQL "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        'Inicializar

        Dim instrucaoSQL As New StringBuilder

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCaixa As Integer = 0, Optional ByVal CdTipoDivergenciaCaixa As Integer = 0) As String
        'Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_Caixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ds_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Vl_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_CaixaOrigem,")
        ' BINARY_CHECKSUM(*) hashes all columns of the row into No_CheckSum, so a caller can later
        ' compare it to tell whether the row changed; rows with different contents can still share
        ' a value.
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")

        ' JaFoi starts False and is set once WHERE has been written, so any later condition is
        ' joined with And instead of a second WHERE.
        Dim JaFoi As Boolean
        If CdCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_Caixa=@CdCaixa")
        End If
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        'Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Produces the same text as _consultarSQLSelect, but both keys must be passed; they are ByRef
    ''' yet only read, never assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_Caixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ds_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Vl_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_CaixaOrigem,")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")

        Dim JaFoi As Boolean
        If CdCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_Caixa=@CdCaixa")
        End If
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Uses the same filter as _obterSQLSelect but leaves out the checksum column, so the returned
    ''' rows carry only the table's fields.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_Caixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_TipoDivergenciaCaixa,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ds_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Ic_Sincronizado,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Vl_Divergencia,")
        instrucaoSQL.AppendLine("       DivergenciaCaixa.Cd_CaixaOrigem")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")

        Dim JaFoi As Boolean
        If CdCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_Caixa=@CdCaixa")
        End If
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only the checksum of the filtered rows, so a caller can compare it with a
    ''' No_CheckSum read earlier without reloading the data columns; with both keys zero it yields
    ''' one checksum per row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCaixa As Integer, ByRef CdTipoDivergenciaCaixa As Integer) As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT ")
        instrucaoSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")

        Dim JaFoi As Boolean
        If CdCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_Caixa=@CdCaixa")
        End If
        If CdTipoDivergenciaCaixa <> 0 Then
            If Not JaFoi Then
                instrucaoSQL.AppendLine("WHERE    ")
                JaFoi = True
            Else
                instrucaoSQL.AppendLine("         And ")
            End If
            instrucaoSQL.AppendLine("DivergenciaCaixa.Cd_TipoDivergenciaCaixa=@CdTipoDivergenciaCaixa")
        End If

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _consultarSQLInsert() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("INSERT INTO DivergenciaCaixa")
        instrucaoSQL.AppendLine("           (Cd_Caixa")
        instrucaoSQL.AppendLine("           ,Cd_TipoDivergenciaCaixa")
        instrucaoSQL.AppendLine("           ,Ds_Divergencia")
        instrucaoSQL.AppendLine("           ,Ic_Sincronizado")
        instrucaoSQL.AppendLine("           ,Vl_Divergencia")
        instrucaoSQL.AppendLine("           ,Cd_CaixaOrigem)")
        instrucaoSQL.AppendLine("VALUES")
        instrucaoSQL.AppendLine("           (@Cd_Caixa")
        instrucaoSQL.AppendLine("           ,@Cd_TipoDivergenciaCaixa")
        instrucaoSQL.AppendLine("           ,@Ds_Divergencia")
        instrucaoSQL.AppendLine("           ,@Ic_Sincronizado")
        instrucaoSQL.AppendLine("           ,@Vl_Divergencia")
        instrucaoSQL.AppendLine("           ,@Cd_CaixaOrigem)")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Only the four data columns are set; the two key columns appear only in WHERE, so this
    ''' statement cannot move a row to another Cd_Caixa or divergence type.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("Update DivergenciaCaixa")
        instrucaoSQL.AppendLine("SET    Ds_Divergencia = @Ds_Divergencia")
        instrucaoSQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        instrucaoSQL.AppendLine("      ,Vl_Divergencia = @Vl_Divergencia")
        instrucaoSQL.AppendLine("      ,Cd_CaixaOrigem = @Cd_CaixaOrigem")
        instrucaoSQL.AppendLine("WHERE  Cd_Caixa = @Cd_Caixa")
        instrucaoSQL.AppendLine("       And Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Both keys are required here; unlike the selects, there is no zero case that widens the
    ''' match.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("DELETE ")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")
        instrucaoSQL.AppendLine("WHERE  Cd_Caixa = @Cd_Caixa")
        instrucaoSQL.AppendLine("       And Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")

        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("Update DivergenciaCaixa")
        instrucaoSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ds_Divergencia")
        instrucaoSQL.AppendLine("      ,Ic_Sincronizado")
        instrucaoSQL.AppendLine("      ,Vl_Divergencia")
        instrucaoSQL.AppendLine("WHERE  Cd_Caixa = @Cd_Caixa")
        instrucaoSQL.AppendLine("       And Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of DivergenciaCaixa in the CheckSumTabela entry named
    ''' DivergenciaCaixa; it has to run after rows are added or removed for the validation below to
    ''' read zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("UPDATE CheckSumTabela")
        instrucaoSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM DivergenciaCaixa)")
        instrucaoSQL.AppendLine("WHERE  Nm_Tabela = 'DivergenciaCaixa'")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts the stored count from the live count: 12 stored and 13 present give
    ''' Qt_DiferencaCheckSum = 1, while 0 means the counts match. If CheckSumTabela has no
    ''' DivergenciaCaixa entry, the subquery is NULL and so is the result.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        instrucaoSQL.AppendLine("                             FROM   CheckSumTabela")
        instrucaoSQL.AppendLine("                            WHERE  Nm_Tabela = 'DivergenciaCaixa') As Qt_DiferencaCheckSum")
        instrucaoSQL.AppendLine("FROM   DivergenciaCaixa")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ''Instrução Textual
        Dim instrucaoSQL As New StringBuilder

        instrucaoSQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ds_Divergencia")
        instrucaoSQL.AppendLine("      ,Ic_Sincronizado")
        instrucaoSQL.AppendLine("      ,Vl_Divergencia")
        instrucaoSQL.AppendLine("WHERE  Cd_Caixa = @Cd_Caixa")
        instrucaoSQL.AppendLine("       And Cd_TipoDivergenciaCaixa = @Cd_TipoDivergenciaCaixa")

        ''Retornar 
        Return instrucaoSQL.ToString
    End Function

#End Region

End Class
