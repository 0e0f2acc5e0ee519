''' <summary>
''' Builds SQL Server command text for the NCMSubItemCEST table. Rows in that table are identified
''' by the six columns Cd_CEST, Cd_NCMCapitulo, Cd_NCMItem, Cd_NCMPosicao, Cd_NCMSubItem and
''' Cd_NCMSubPosicao. Each shared function starts its own StringBuilder and returns a string with
''' named parameters, so the class keeps no state and the caller must bind every parameter the text
''' names before running it. The four filtered select builders add a WHERE clause only for the
''' arguments they are given. Insert supplies all six key columns, while update, delete and the
''' per-row checksum statements match a row on all six. The checksum statements come in
''' store/validate pairs, one per row and one per table, and each validation compares live data with
''' what its store statement last wrote.
''' </summary>
Friend Class NCMSubItemCESTDALSQL
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim _SQL As New System.Text.StringBuilder
        Return _SQL.ToString
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCEST As String = "",Optional ByVal CdNCMCapitulo As Integer = -1,Optional ByVal CdNCMItem As Integer = -1,Optional ByVal CdNCMPosicao As Integer = -1,Optional ByVal CdNCMSubItem As Integer = -1,Optional ByVal CdNCMSubPosicao As Integer = -1) As String
        ' A Select Case True whose only branch is Case Else always runs that branch, so the body
        ' behaves as a plain block and its Return is always reached.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("SELECT ")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_CEST,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMCapitulo,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMPosicao,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubPosicao,")
                _SQL.AppendLine("       NCMSubItemCEST.Ic_Sincronizado,")
                ' BINARY_CHECKSUM(*) is evaluated by SQL Server over every column of the row,
                ' including columns not listed above. A caller can keep this No_CheckSum and
                ' compare it with a later read to notice that the row was changed.
                _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
                _SQL.AppendLine("FROM   NCMSubItemCEST")

                ' _WHERE starts as False, the Visual Basic default for Boolean. The first active
                ' filter writes WHERE and sets it, and each later filter writes And first, so any
                ' subset of filters yields valid SQL. For example, with CdCEST empty,
                ' CdNCMCapitulo 12 and CdNCMItem 3, the text ends with WHERE, the Cd_NCMCapitulo
                ' condition, And, and the Cd_NCMItem condition.
                Dim _WHERE As Boolean
                ' CdCEST must not be Nothing because Trim is called on it. An empty or all-space
                ' value skips the filter. Otherwise the column is upper-cased and matched with
                ' Like, so any case folding or wildcards in the value are up to whoever binds
                ' @CdCEST. This parameter has no underscore, unlike @Cd_CEST in the write
                ' statements.
                If CdCEST.Trim <> "" Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("Upper(NCMSubItemCEST.Cd_CEST) Like @CdCEST")
                End If
                ' -1 is the "no filter" value for every integer key, so 0 and all other values add
                ' an equality test. A stored key of -1 cannot be searched for through this method.
                If CdNCMCapitulo <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
                End If
                If CdNCMItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMItem=@CdNCMItem")
                End If
                If CdNCMPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
                End If
                If CdNCMSubItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubItem=@CdNCMSubItem")
                End If
                If CdNCMSubPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
                End If

                ' When every argument keeps its default, no WHERE is written and the query returns
                ' every row of the table.
                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubItem As Integer,ByRef CdNCMSubPosicao As Integer) As String
        ' Produces the same text as _consultarSQLSelect, but all six arguments are required. The
        ' ByRef arguments are only read here, so the caller's variables are left as they were.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("SELECT ")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_CEST,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMCapitulo,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMPosicao,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubPosicao,")
                _SQL.AppendLine("       NCMSubItemCEST.Ic_Sincronizado,")
                _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
                _SQL.AppendLine("FROM   NCMSubItemCEST")

                Dim _WHERE As Boolean
                ' The same blank test as in _consultarSQLSelect applies here: a Nothing CdCEST
                ' raises an exception, and a blank one drops the Cd_CEST filter.
                If CdCEST.Trim <> "" Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("Upper(NCMSubItemCEST.Cd_CEST) Like @CdCEST")
                End If
                If CdNCMCapitulo <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
                End If
                If CdNCMItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMItem=@CdNCMItem")
                End If
                If CdNCMPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
                End If
                If CdNCMSubItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubItem=@CdNCMSubItem")
                End If
                If CdNCMSubPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
                End If

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubItem As Integer,ByRef CdNCMSubPosicao As Integer) As String
        ' Uses the same filter rules as the other select builders but leaves out the checksum
        ' column. The result therefore shows only whether, and which, rows match.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("SELECT ")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_CEST,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMCapitulo,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMPosicao,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubItem,")
                _SQL.AppendLine("       NCMSubItemCEST.Cd_NCMSubPosicao,")
                ' This is the last column in the list, so it has no trailing comma. A column added
                ' after it needs a comma here.
                _SQL.AppendLine("       NCMSubItemCEST.Ic_Sincronizado")
                _SQL.AppendLine("FROM   NCMSubItemCEST")

                Dim _WHERE As Boolean
                If CdCEST.Trim <> "" Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("Upper(NCMSubItemCEST.Cd_CEST) Like @CdCEST")
                End If
                If CdNCMCapitulo <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
                End If
                If CdNCMItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMItem=@CdNCMItem")
                End If
                If CdNCMPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
                End If
                If CdNCMSubItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubItem=@CdNCMSubItem")
                End If
                If CdNCMSubPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
                End If

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCEST As String,ByRef CdNCMCapitulo As Integer,ByRef CdNCMItem As Integer,ByRef CdNCMPosicao As Integer,ByRef CdNCMSubItem As Integer,ByRef CdNCMSubPosicao As Integer) As String
        ' Applies the same filters but returns only the BINARY_CHECKSUM value, one per matching
        ' row. This lets a caller compare a row's checksum without reading its columns.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("SELECT ")
                ' The checksum still covers all of the row's columns even though none of them is
                ' selected.
                _SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
                _SQL.AppendLine("FROM   NCMSubItemCEST")

                Dim _WHERE As Boolean
                If CdCEST.Trim <> "" Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("Upper(NCMSubItemCEST.Cd_CEST) Like @CdCEST")
                End If
                If CdNCMCapitulo <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMCapitulo=@CdNCMCapitulo")
                End If
                If CdNCMItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMItem=@CdNCMItem")
                End If
                If CdNCMPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMPosicao=@CdNCMPosicao")
                End If
                If CdNCMSubItem <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubItem=@CdNCMSubItem")
                End If
                If CdNCMSubPosicao <> -1 Then
                    If Not _WHERE Then
                        _SQL.AppendLine("WHERE    ")
                        _WHERE = True
                    Else
                        _SQL.AppendLine("         And ")
                    End If
                    _SQL.AppendLine("NCMSubItemCEST.Cd_NCMSubPosicao=@CdNCMSubPosicao")
                End If

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Needs seven parameters named with underscores (@Cd_CEST and so on), which differ from
        ' the @CdCEST style used by the select builders. No_CheckSumPAF is not written here; in
        ' this class only _selectUpDateCheckSumDeRegistroPAFSQL sets it.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("INSERT INTO NCMSubItemCEST")
                _SQL.AppendLine("           (Cd_CEST")
                _SQL.AppendLine("           ,Cd_NCMCapitulo")
                _SQL.AppendLine("           ,Cd_NCMItem")
                _SQL.AppendLine("           ,Cd_NCMPosicao")
                _SQL.AppendLine("           ,Cd_NCMSubItem")
                _SQL.AppendLine("           ,Cd_NCMSubPosicao")
                _SQL.AppendLine("           ,Ic_Sincronizado)")
                _SQL.AppendLine("VALUES")
                _SQL.AppendLine("           (@Cd_CEST")
                _SQL.AppendLine("           ,@Cd_NCMCapitulo")
                _SQL.AppendLine("           ,@Cd_NCMItem")
                _SQL.AppendLine("           ,@Cd_NCMPosicao")
                _SQL.AppendLine("           ,@Cd_NCMSubItem")
                _SQL.AppendLine("           ,@Cd_NCMSubPosicao")
                _SQL.AppendLine("           ,@Ic_Sincronizado)")
                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' Changes only Ic_Sincronizado and leaves the key columns alone. The stored No_CheckSumPAF
        ' was computed from the earlier flag, so the record checksum update is the step that
        ' brings it in line with the new value.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("Update NCMSubItemCEST")
                _SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
                ' Unlike the select builders, none of these conditions is optional. All six key
                ' parameters have to be bound, and only the row with that exact key is updated.
                _SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
                _SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
                _SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
                _SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
                _SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
                _SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' Removes at most the rows matching the full six-column key. The table's row count then
        ' differs from the number stored in CheckSumTabela until
        ' _selectUpDateCheckSumDeTabelaPAFSQL runs again.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder
                _SQL.AppendLine("DELETE ")
                _SQL.AppendLine("FROM   NCMSubItemCEST")
                _SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
                _SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
                _SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
                _SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
                _SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
                _SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")
                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        ' Writes the per-row checksum that _selectValidarCheckSumDeRegistroPAFSQL later checks. It
        ' must run after any change to Ic_Sincronizado for that validation to return zero.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder

                _SQL.AppendLine("Update NCMSubItemCEST")
                ' The checksum covers the fixed literal and Ic_Sincronizado only; the key columns
                ' just choose the row. The literal and the column list must stay identical to
                ' those in _selectValidarCheckSumDeRegistroPAFSQL, or every row will fail
                ' validation.
                _SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'," & "Ic_Sincronizado)")
                _SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
                _SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
                _SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
                _SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
                _SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
                _SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Records the current row count of NCMSubItemCEST as the table's checksum in
        ' CheckSumTabela. It should run after inserts and deletes so that the matching validation
        ' returns zero.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder

                _SQL.AppendLine("UPDATE CheckSumTabela")
                ' Count(*) always returns a number, so IsNull only guards the shape of the
                ' expression. An empty table stores 0. If CheckSumTabela has no row named
                ' NCMSubItemCEST, the update changes nothing.
                _SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM NCMSubItemCEST)")
                _SQL.AppendLine("WHERE  Nm_Tabela = 'NCMSubItemCEST'")

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns one value: the live row count minus the count last stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder

                ' For example, with 120 stored and 123 rows now present, Qt_DiferencaCheckSum is
                ' 3, and after deleting two of 120 rows it is -2. If CheckSumTabela has no
                ' NCMSubItemCEST row, the subquery yields NULL and so does the difference.
                _SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
                _SQL.AppendLine("                             FROM   CheckSumTabela")
                _SQL.AppendLine("                            WHERE  Nm_Tabela = 'NCMSubItemCEST') As Qt_DiferencaCheckSum")
                _SQL.AppendLine("FROM   NCMSubItemCEST")

                Return _SQL.ToString
        End Select
    End Function
    ''' <summary>
    ''' Metodo utilizado para montar o parametro de consulto utilizando query
    ''' para o objeto NCMSubItemCEST.
    ''' </summary>
    ''' <returns>Parametro de consulta do objeto</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        ' Checks one row identified by the full six-column key against the checksum written by
        ' _selectUpDateCheckSumDeRegistroPAFSQL.
        Select Case True
            Case Else
                Dim _SQL As New System.Text.StringBuilder

                ' The stored value goes through IsNull, so a row never stamped compares as 0
                ' against the recomputed checksum. Both sides go through ABS, so stored and
                ' recomputed values differing only in sign also give zero. A matching stamp yields
                ' 0; any other result is non-zero.
                _SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca'," & "Ic_Sincronizado))")
                _SQL.AppendLine("FROM   NCMSubItemCEST")
                _SQL.AppendLine("WHERE  Cd_CEST = @Cd_CEST")
                _SQL.AppendLine("       And Cd_NCMCapitulo = @Cd_NCMCapitulo")
                _SQL.AppendLine("       And Cd_NCMItem = @Cd_NCMItem")
                _SQL.AppendLine("       And Cd_NCMPosicao = @Cd_NCMPosicao")
                _SQL.AppendLine("       And Cd_NCMSubItem = @Cd_NCMSubItem")
                _SQL.AppendLine("       And Cd_NCMSubPosicao = @Cd_NCMSubPosicao")

                ' If no row has the given key, the query returns no rows rather than a difference,
                ' so callers must handle an empty result.
                Return _SQL.ToString
        End Select
    End Function
End Class
