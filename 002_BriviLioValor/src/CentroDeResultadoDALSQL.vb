Friend Class CentroDeResultadoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim myBuffer As New System.Text.StringBuilder

        Return myBuffer.ToString
    End Function
    ''' <summary>
    ''' With both arguments at 0 there is no WHERE, so every row of CentroDeResultado is
    ''' returned. blnWhere decides whether each condition opens with WHERE or with And.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCentroDeResultado As Integer = 0,
                                                            Optional ByVal CdPessoaUsuaria As Integer = 0) As String
        Dim myBuffer As New System.Text.StringBuilder

        ' Starts False by default in VB. Example: keys 5 and 0 give "WHERE" plus only the first
        ' condition, and keys 5 and 7 give "WHERE", the first condition, "And", then the second
        ' condition.
        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeResultado.Cd_CentroDeResultado,")
        myBuffer.AppendLine("       CentroDeResultado.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeResultado.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        ' BINARY_CHECKSUM(*) spans every column of the table, including No_CheckSumPAF.
        ' Writing that column therefore also changes the No_CheckSum read here, and a
        ' No_CheckSum read earlier stops matching.
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeResultado")

        ' Zero means "no filter", so this builder cannot select a row whose key really is 0.
        If CdCentroDeResultado <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            ' Only the parameter name goes into the text, never the value, so the key reaches the
            ' server as a bound parameter.
            myBuffer.AppendLine("CentroDeResultado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Each key is tested only when it is non-zero. With both at 0 the text returns the whole
    ''' table instead of a single row.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdCentroDeResultado As Integer,
                                                    ByRef CdPessoaUsuaria As Integer) As String
        ' Builds the same text as _consultarSQLSelect. The ByRef keys are only read and never
        ' assigned, so the caller's variables come back unchanged.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeResultado.Cd_CentroDeResultado,")
        myBuffer.AppendLine("       CentroDeResultado.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeResultado.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeResultado.Nm_CentroDeResultado,")
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeResultado")

        If CdCentroDeResultado <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Lists Cd_PessoaUsuaria before Cd_CentroDeResultado, unlike the other selects, so results
    ''' must be read by column name rather than by position.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdCentroDeResultado As Integer,
                                                    ByRef CdPessoaUsuaria As Integer) As String
        ' This select returns no No_CheckSum column, so its rows cannot take part in the checksum
        ' comparison that the other selects allow.
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        myBuffer.AppendLine("       CentroDeResultado.Cd_PessoaUsuaria,")
        myBuffer.AppendLine("       CentroDeResultado.Cd_CentroDeResultado,")
        myBuffer.AppendLine("       CentroDeResultado.Ic_Sincronizado,")
        myBuffer.AppendLine("       CentroDeResultado.Nm_CentroDeResultado")
        myBuffer.AppendLine("FROM   CentroDeResultado")

        ' The same zero-skipping rule applies, so keys of 0 and 0 match every row.
        If CdCentroDeResultado <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' The FROM and conditions must stay equal to those of _obterSQLSelect so that this sum can
    ''' be compared with the No_CheckSum read there.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCentroDeResultado As Integer,
                                                    ByRef CdPessoaUsuaria As Integer) As String
        Dim myBuffer As New System.Text.StringBuilder

        Dim blnWhere As Boolean

        myBuffer.AppendLine("SELECT ")
        ' Without grouping, BINARY_CHECKSUM(*) gives one value for each matching row. With both
        ' keys at 0 the result has one row per table row, not a single sum.
        myBuffer.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        myBuffer.AppendLine("FROM   CentroDeResultado")

        If CdCentroDeResultado <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not blnWhere Then
                myBuffer.AppendLine("WHERE    ")
                blnWhere = True
            Else
                myBuffer.AppendLine("         And ")
            End If

            myBuffer.AppendLine("CentroDeResultado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return myBuffer.ToString

    End Function


    ''' <summary>
    ''' Cd_CentroDeResultado comes from the caller. SQL pairs the column list and the value list
    ''' by position.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim myBuffer As New System.Text.StringBuilder

        ' No_CheckSumPAF is not written here, so a new row has no valid PAF stamp until
        ' _selectUpDateCheckSumDeRegistroPAFSQL runs for its keys.
        myBuffer.AppendLine("INSERT INTO CentroDeResultado")
        myBuffer.AppendLine("           (Cd_CentroDeResultado")
        myBuffer.AppendLine("           ,Cd_PessoaUsuaria")
        myBuffer.AppendLine("           ,Ic_Sincronizado")
        myBuffer.AppendLine("           ,Nm_CentroDeResultado)")
        myBuffer.AppendLine("VALUES")
        myBuffer.AppendLine("           (@Cd_CentroDeResultado")
        myBuffer.AppendLine("           ,@Cd_PessoaUsuaria")
        myBuffer.AppendLine("           ,@Ic_Sincronizado")
        myBuffer.AppendLine("           ,@Nm_CentroDeResultado)")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' The keys appear only in WHERE and are never changed here. A missing row gives zero
    ''' affected rows, not an error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("Update CentroDeResultado")
        ' A new Nm_CentroDeResultado leaves the stored No_CheckSumPAF stale. The record validator
        ' then reports a non-zero difference until the record stamp is rewritten.
        myBuffer.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        myBuffer.AppendLine("      ,Nm_CentroDeResultado = @Nm_CentroDeResultado")
        myBuffer.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function
    ''' <summary>
    ''' Both keys are always in the WHERE, so only rows sharing that exact pair are removed.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("DELETE ")
        myBuffer.AppendLine("FROM   CentroDeResultado")
        ' Both parameters must be bound. A pair that matches nothing deletes zero rows.
        myBuffer.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function


#Region "Métodos de Manutenção de Checksum - PAF"

    ''' <summary>
    ''' The stamp depends only on a fixed literal and Nm_CentroDeResultado. Changing Ic_Sincronizado
    ''' or the keys leaves it valid, while changing the name makes it stale.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("Update CentroDeResultado")
        ' The same literal and column order must appear in _selectValidarCheckSumDeRegistroPAFSQL,
        ' or every row will show a difference.
        myBuffer.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca', Nm_CentroDeResultado)")
        myBuffer.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function

    ''' <summary>
    ''' Stores the current number of rows, not a hash. The count has no filter by user, so a table
    ''' of 12 rows stores 12.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim myBuffer As New System.Text.StringBuilder

        myBuffer.AppendLine("UPDATE CheckSumTabela")
        myBuffer.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM CentroDeResultado)")
        ' Only the CheckSumTabela row named 'CentroDeResultado' is touched. If that row does not
        ' exist, nothing is updated and no error is raised.
        myBuffer.AppendLine("WHERE  Nm_Tabela = 'CentroDeResultado'")

        Return myBuffer.ToString

    End Function

    ''' <summary>
    ''' Returns the live row count minus the stored count. Example: stored 12 with 13 rows now gives
    ''' 1, and after one delete it gives -1.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim myBuffer As New System.Text.StringBuilder

        ' If no CheckSumTabela row carries this name, the subquery yields NULL and the whole
        ' difference is NULL rather than a number. More than one such row makes the subquery fail.
        myBuffer.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        myBuffer.AppendLine("                             FROM   CheckSumTabela")
        myBuffer.AppendLine("                            WHERE  Nm_Tabela = 'CentroDeResultado') As Qt_DiferencaCheckSum")
        myBuffer.AppendLine("FROM   CentroDeResultado")

        Return myBuffer.ToString

    End Function

    ''' <summary>
    ''' Recomputes the stamp with the same expression as the record update and subtracts it from the
    ''' stored value. A result of 0 means the name has not changed since the last stamp.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim myBuffer As New System.Text.StringBuilder

        ' A NULL No_ChecksumPAF, such as on a row inserted but never stamped, gives NULL instead
        ' of a number. Keys that match no row give an empty result.
        myBuffer.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca', Nm_CentroDeResultado)")
        myBuffer.AppendLine("FROM   CentroDeResultado")
        myBuffer.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        myBuffer.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return myBuffer.ToString

    End Function
#End Region


End Class
