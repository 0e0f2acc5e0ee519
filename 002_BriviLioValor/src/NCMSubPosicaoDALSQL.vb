' Builds, as plain strings, the SQL Server statements that read, insert, update and delete rows of
' the NCMSubPosicao table, where a row is picked out by Cd_NCMCapitulo, Cd_NCMPosicao and
' Cd_NCMSubPosicao together, plus statements that store and compare checksums. Every method is
' Shared and keeps no state: it appends lines to a fresh StringBuilder and returns the text,
' leaving parameter binding and execution to the caller. The select builders name their parameters
' @CdNCMCapitulo, @CdNCMPosicao and @CdNCMSubPosicao, while the insert, update, delete and
' checksum statements use @Cd_NCMCapitulo style names, so the caller must bind the names that
' match the statement it runs.
Imports System.Text

Friend Class NCMSubPosicaoDALSQL

    #Region "Variáveis"

    #End Region

    #Region "Construtor"
    #End Region

    #Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim loStringSQL As New StringBuilder()

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Builds the filtered list query, where -1 means "no filter" for each code, so a code of -1
    ''' can never be searched for. Each supplied code adds one condition; the first is preceded by
    ''' WHERE and the rest by And. Example: (84, -1, 71) gives WHERE, the Cd_NCMCapitulo condition,
    ''' And, then the Cd_NCMSubPosicao condition. Calling with no arguments leaves out WHERE and
    ''' lists the whole table.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdNCMCapitulo As Integer = -1,
                                               Optional ByVal CdNCMPosicao As Integer = -1,
                                               Optional ByVal CdNCMSubPosicao As Integer = -1) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMCapitulo,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMSubPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Ic_Sincronizado,")

        ' BINARY_CHECKSUM(*) folds every column of the row into No_CheckSum. If a later read of
        ' the same expression returns a different value, the row changed in between.
        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        ' Starts False, so the first active filter opens the WHERE clause and each later one is
        ' joined with And.
        Dim lcWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            ' Only a placeholder goes into the text, never the value. The caller must add
            ' @CdNCMCapitulo to the command whenever this condition is present.
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If

        Return loStringSQL.ToString
    End Function


    ''' <summary>
    ''' Returns exactly the text _consultarSQLSelect gives for the same codes, but all three codes
    ''' are required arguments. They are only read to decide which conditions to add and are never
    ''' assigned.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMCapitulo,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMSubPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Ic_Sincronizado,")

        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        Dim lcWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Same filter rules and key columns as the select above, but without No_CheckSum, so the
    ''' result carries only the codes and Ic_Sincronizado.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMCapitulo,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Cd_NCMSubPosicao,")

        loStringSQL.AppendLine("       NCMSubPosicao.Ic_Sincronizado")

        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        Dim lcWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Returns only No_CheckSum, built with the same expression and filter rules as
    ''' _consultarSQLSelect, so for a given row the two values can be compared.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdNCMCapitulo As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("SELECT ")

        loStringSQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        Dim lcWhere As Boolean

        If CdNCMCapitulo <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMCapitulo=@CdNCMCapitulo")
        End If

        If CdNCMPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMPosicao=@CdNCMPosicao")
        End If

        If CdNCMSubPosicao <> -1 Then
            If Not lcWhere Then
                loStringSQL.AppendLine("WHERE    ")
                lcWhere = True
            Else
                loStringSQL.AppendLine("         And ")
            End If
            loStringSQL.AppendLine("NCMSubPosicao.Cd_NCMSubPosicao=@CdNCMSubPosicao")
        End If

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Inserir"

    ''' <summary>
    ''' All four columns come from parameters, the three codes included, so this statement generates
    ''' no key of its own.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("INSERT INTO NCMSubPosicao")
        loStringSQL.AppendLine("           (Cd_NCMCapitulo")
        loStringSQL.AppendLine("           ,Cd_NCMPosicao")
        loStringSQL.AppendLine("           ,Cd_NCMSubPosicao")
        loStringSQL.AppendLine("           ,Ic_Sincronizado)")
        loStringSQL.AppendLine("VALUES")
        loStringSQL.AppendLine("           (@Cd_NCMCapitulo")
        loStringSQL.AppendLine("           ,@Cd_NCMPosicao")
        loStringSQL.AppendLine("           ,@Cd_NCMSubPosicao")
        loStringSQL.AppendLine("           ,@Ic_Sincronizado)")

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Alterar"

    ''' <summary>
    ''' Only Ic_Sincronizado is in SET, and the three codes appear only in WHERE to find the row. No
    ''' statement in this class changes a code of an existing row.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim loStringSQL As New StringBuilder()
        loStringSQL.AppendLine("Update NCMSubPosicao")

        loStringSQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")

        loStringSQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        loStringSQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        loStringSQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Deletar"

    ''' <summary>
    ''' All three codes are always in WHERE, unlike the select builders. Only rows matching the full
    ''' triple are removed, and each of the three parameters must be bound.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim loStringSQL As New StringBuilder()

        loStringSQL.AppendLine("DELETE ")
        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        loStringSQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        loStringSQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        loStringSQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return loStringSQL.ToString
    End Function

    #End Region

    #Region "Sincronizar"

    ''' <summary>
    ''' Writes into No_CheckSumPAF a BINARY_CHECKSUM taken over a fixed literal and Ic_Sincronizado,
    ''' for the row with the given three codes. _selectValidarCheckSumDeRegistroPAFSQL recomputes
    ''' the same expression to compare against it.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim loStringSQL As New StringBuilder

        loStringSQL.AppendLine("Update NCMSubPosicao")

        loStringSQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")

        loStringSQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        loStringSQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        loStringSQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return loStringSQL.ToString
    End Function

    ''' <summary>
    ''' Stores the current row count of NCMSubPosicao in the CheckSumTabela row whose Nm_Tabela is
    ''' 'NCMSubPosicao'; an empty table stores 0. If CheckSumTabela has no such row, nothing is
    ''' updated.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim loStringSQL As New StringBuilder

        loStringSQL.AppendLine("UPDATE CheckSumTabela")
        loStringSQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMSubPosicao)")
        loStringSQL.AppendLine("WHERE  Nm_Tabela = 'NCMSubPosicao'")

        Return loStringSQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim loStringSQL As New StringBuilder

        ' Qt_DiferencaCheckSum is the current row count minus the count last stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL. For example, 120 rows against a stored 118 gives 2.
        ' A result of 0 means the count is unchanged, which also happens when as many rows were
        ' added as removed. If CheckSumTabela has no 'NCMSubPosicao' row, the subquery is NULL and
        ' so is the result.
        loStringSQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        loStringSQL.AppendLine("                             FROM   CheckSumTabela")
        loStringSQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMSubPosicao') As Qt_DiferencaCheckSum")

        loStringSQL.AppendLine("FROM   NCMSubPosicao")

        Return loStringSQL.ToString
    End Function

    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim loStringSQL As New StringBuilder

        ' Takes the absolute value of the stored No_ChecksumPAF, reading NULL as 0, and subtracts
        ' the checksum recomputed with the expression that _selectUpDateCheckSumDeRegistroPAFSQL
        ' stores, for the row with the three given codes.
        loStringSQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")

        loStringSQL.AppendLine("WHERE  Cd_NCMCapitulo = @Cd_NCMCapitulo")
        loStringSQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
        loStringSQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

        Return loStringSQL.ToString
    End Function

    #End Region

End Class
