Friend Class LanContaGerencialConsolidadoDALSQL
#Region "SQL Funções"
    ''' <summary>
    ''' Retorna o SQL para a obtenção do Id
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String

        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL padrão e filtra
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdCentroDeResultado As Integer = 0, Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoAno As Integer = 0, Optional ByVal NoMes As Integer = 0) As String

        ' Zero in any argument means no filter on that column, since each key is tested with <> 0.
        ' With all five left at their default of 0, the statement has no WHERE clause and reads
        ' every row of the table.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_CentroDeResultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_ContaGerencial,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Ic_Sincronizado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Ano,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Mes,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado01,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado02,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado03,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado04,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado05,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado06,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado07,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado08,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado09,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado10,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado11,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado12,")
        ' BINARY_CHECKSUM(*) is computed by SQL Server over all columns of each row and returned
        ' as No_CheckSum. _obterNoCheckSumSQLSelect builds the same expression over the same
        ' table, so a value read here can be compared with one from that statement for the same
        ' row.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")

        ' Where starts as False and flips on the first nonzero key, so WHERE is written once and
        ' And is written before every later condition. Example: CdContaGerencial = 7 and NoMes = 3
        ' with the rest 0 yields WHERE, the Cd_ContaGerencial line, And, then the No_Mes line. The
        ' conditions always appear in the order of these five checks, whatever order the caller
        ' thinks of them in.
        Dim Where As Boolean
        If CdCentroDeResultado <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Each condition goes on its own line after the WHERE or And line, and AppendLine's
            ' line breaks keep the tokens apart. The parameter names here have no underscores,
            ' unlike those in the insert, update and delete statements.
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdContaGerencial <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_ContaGerencial=@CdContaGerencial")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Ano=@NoAno")
        End If
        ' NoMes is checked last, so when it is the only nonzero key it still gets the WHERE
        ' keyword, because Where is still False at that point.
        If NoMes <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Mes=@NoMes")
        End If

        ' The returned text holds placeholders only for the nonzero keys. A parameter bound for a
        ' zero key is not referenced, while a missing parameter for a nonzero key makes SQL Server
        ' reject the statement with an undeclared variable error.
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL padrão para a carga do objeto
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        ' Builds text identical to _consultarSQLSelect, but all five keys are required ByRef
        ' arguments. They are only read, never assigned, so the caller's variables stay unchanged.
        ' A zero key still drops its filter, so passing all zeros returns every row rather than
        ' one.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_CentroDeResultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_ContaGerencial,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Ic_Sincronizado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Ano,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Mes,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado01,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado02,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado03,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado04,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado05,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado06,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado07,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado08,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado09,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado10,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado11,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado12,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")

        ' Where is a local that starts False on each call, so no state carries over between calls.
        ' The five checks below mirror _consultarSQLSelect line for line, and any change to one
        ' builder's filters has to be repeated in the others to keep their results consistent.
        Dim Where As Boolean
        If CdCentroDeResultado <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdContaGerencial <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_ContaGerencial=@CdContaGerencial")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Mes=@NoMes")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL para verificar a existência do registro
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        ' Uses the same filter logic as the other selects. The column list starts with
        ' Cd_PessoaUsuaria instead of Cd_CentroDeResultado, so reading by ordinal gives different
        ' columns than _obterSQLSelect does for the first three positions, and there is no
        ' No_CheckSum column.
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_CentroDeResultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Cd_ContaGerencial,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Ic_Sincronizado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Ano,")
        SQL.AppendLine("       LanContaGerencialConsolidado.No_Mes,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado01,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado02,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado03,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado04,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado05,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado06,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado07,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado08,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado09,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado10,")
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado11,")
        ' Vl_Resultado12 has no trailing comma because it is the last selected column here; adding
        ' a column after it needs a comma on this line first.
        SQL.AppendLine("       LanContaGerencialConsolidado.Vl_Resultado12")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")

        Dim Where As Boolean
        If CdCentroDeResultado <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdContaGerencial <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_ContaGerencial=@CdContaGerencial")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Mes=@NoMes")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL de Retorno do NoCheckSum
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdCentroDeResultado As Integer, ByRef CdContaGerencial As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoAno As Integer, ByRef NoMes As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        ' Only the row checksum is selected, one value per matching row. When any key is left at
        ' zero the filter is looser, and checksums for several rows can come back.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")

        Dim Where As Boolean
        If CdCentroDeResultado <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_CentroDeResultado=@CdCentroDeResultado")
        End If
        If CdContaGerencial <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_ContaGerencial=@CdContaGerencial")
        End If
        If CdPessoaUsuaria <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NoAno <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Ano=@NoAno")
        End If
        If NoMes <> 0 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("LanContaGerencialConsolidado.No_Mes=@NoMes")
        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL de inclusão do objeto
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder

        ' The column list and the VALUES list are written in the same order, with nineteen entries
        ' each. SQL pairs them by position, so a new column must be added to both lists at the
        ' same place, or values land in the wrong columns.
        SQL.AppendLine("INSERT INTO LanContaGerencialConsolidado")
        SQL.AppendLine("           (Cd_CentroDeResultado")
        SQL.AppendLine("           ,Cd_ContaGerencial")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_Ano")
        SQL.AppendLine("           ,No_Mes")
        SQL.AppendLine("           ,Vl_Resultado")
        SQL.AppendLine("           ,Vl_Resultado01")
        SQL.AppendLine("           ,Vl_Resultado02")
        SQL.AppendLine("           ,Vl_Resultado03")
        SQL.AppendLine("           ,Vl_Resultado04")
        SQL.AppendLine("           ,Vl_Resultado05")
        SQL.AppendLine("           ,Vl_Resultado06")
        SQL.AppendLine("           ,Vl_Resultado07")
        SQL.AppendLine("           ,Vl_Resultado08")
        SQL.AppendLine("           ,Vl_Resultado09")
        SQL.AppendLine("           ,Vl_Resultado10")
        SQL.AppendLine("           ,Vl_Resultado11")
        SQL.AppendLine("           ,Vl_Resultado12)")
        SQL.AppendLine("VALUES")
        ' Every placeholder here is required, including the five keys and Ic_Sincronizado. Nothing
        ' is defaulted, so each one must be bound even when its value is zero.
        SQL.AppendLine("           (@Cd_CentroDeResultado")
        SQL.AppendLine("           ,@Cd_ContaGerencial")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_Ano")
        SQL.AppendLine("           ,@No_Mes")
        SQL.AppendLine("           ,@Vl_Resultado")
        SQL.AppendLine("           ,@Vl_Resultado01")
        SQL.AppendLine("           ,@Vl_Resultado02")
        SQL.AppendLine("           ,@Vl_Resultado03")
        SQL.AppendLine("           ,@Vl_Resultado04")
        SQL.AppendLine("           ,@Vl_Resultado05")
        SQL.AppendLine("           ,@Vl_Resultado06")
        SQL.AppendLine("           ,@Vl_Resultado07")
        SQL.AppendLine("           ,@Vl_Resultado08")
        SQL.AppendLine("           ,@Vl_Resultado09")
        SQL.AppendLine("           ,@Vl_Resultado10")
        SQL.AppendLine("           ,@Vl_Resultado11")
        SQL.AppendLine("           ,@Vl_Resultado12)")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL de atualização do objeto
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _consultarSQLUpdate() As String

        Dim SQL As New System.Text.StringBuilder

        ' Only Ic_Sincronizado and the thirteen Vl_Resultado columns are changed. The five key
        ' columns appear only in the WHERE clause, so this statement cannot move a row to
        ' different key values.
        SQL.AppendLine("Update LanContaGerencialConsolidado")
        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Resultado = @Vl_Resultado")
        SQL.AppendLine("      ,Vl_Resultado01 = @Vl_Resultado01")
        SQL.AppendLine("      ,Vl_Resultado02 = @Vl_Resultado02")
        SQL.AppendLine("      ,Vl_Resultado03 = @Vl_Resultado03")
        SQL.AppendLine("      ,Vl_Resultado04 = @Vl_Resultado04")
        SQL.AppendLine("      ,Vl_Resultado05 = @Vl_Resultado05")
        SQL.AppendLine("      ,Vl_Resultado06 = @Vl_Resultado06")
        SQL.AppendLine("      ,Vl_Resultado07 = @Vl_Resultado07")
        SQL.AppendLine("      ,Vl_Resultado08 = @Vl_Resultado08")
        SQL.AppendLine("      ,Vl_Resultado09 = @Vl_Resultado09")
        SQL.AppendLine("      ,Vl_Resultado10 = @Vl_Resultado10")
        SQL.AppendLine("      ,Vl_Resultado11 = @Vl_Resultado11")
        SQL.AppendLine("      ,Vl_Resultado12 = @Vl_Resultado12")
        ' All five keys are matched by equality, without the zero-means-any rule of the selects. A
        ' key bound as 0 matches only rows that store 0 in that column. If nothing matches, the
        ' statement changes no rows and raises no error.
        SQL.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        SQL.AppendLine("       And Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Ano = @No_Ano")
        SQL.AppendLine("       And No_Mes = @No_Mes")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL de exclusão do objeto
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _consultarSQLDelete() As String

        Dim SQL As New System.Text.StringBuilder

        ' Deletes by the same five-key equality as the update. A key that matches nothing deletes
        ' nothing rather than failing, so the affected-row count is the only sign of whether a row
        ' was removed.
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")
        SQL.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        SQL.AppendLine("       And Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Ano = @No_Ano")
        SQL.AppendLine("       And No_Mes = @No_Mes")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL para gerar o CheckSum de uma determinada instância do Objeto
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update LanContaGerencialConsolidado")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Resultado")
        SQL.AppendLine("      ,Vl_Resultado01")
        SQL.AppendLine("      ,Vl_Resultado02")
        SQL.AppendLine("      ,Vl_Resultado03")
        SQL.AppendLine("      ,Vl_Resultado04")
        SQL.AppendLine("      ,Vl_Resultado05")
        SQL.AppendLine("      ,Vl_Resultado06")
        SQL.AppendLine("      ,Vl_Resultado07")
        SQL.AppendLine("      ,Vl_Resultado08")
        SQL.AppendLine("      ,Vl_Resultado09")
        SQL.AppendLine("      ,Vl_Resultado10")
        SQL.AppendLine("      ,Vl_Resultado11")
        SQL.AppendLine("      ,Vl_Resultado12")
        ' The target rows are chosen by the same five underscore-named key parameters as the
        ' update and delete. The checksum is stored in No_CheckSumPAF, a column separate from the
        ' No_CheckSum alias returned by the selects.
        SQL.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        SQL.AppendLine("       And Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Ano = @No_Ano")
        SQL.AppendLine("       And No_Mes = @No_Mes")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL para gerar o CheckSum de toda a Tabela
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Stores the current row count of LanContaGerencialConsolidado, not a hash, in
        ' CheckSumTabela.No_CheckSum. Count(*) returns 0 on an empty table, so the stored value is
        ' a number even then.
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM LanContaGerencialConsolidado)")
        ' Only the CheckSumTabela row named after this table is touched. If that row does not
        ' exist, the update affects nothing and no count is recorded.
        SQL.AppendLine("WHERE  Nm_Tabela = 'LanContaGerencialConsolidado'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL para validar o CheckSum de toda a Tabela
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Returns the current row count minus the count stored by
        ' _selectUpDateCheckSumDeTabelaPAFSQL, as Qt_DiferencaCheckSum. Example: 42 rows now and
        ' 40 stored gives 2, a net gain of two rows since the count was last stored; 0 means the
        ' counts agree. If CheckSumTabela has no row for this table, the subquery yields NULL and
        ' the result is NULL.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        ' The subquery is filtered by the literal table name, which must match exactly the
        ' Nm_Tabela value written by the table-checksum update.
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'LanContaGerencialConsolidado') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   LanContaGerencialConsolidado")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Retorna o SQL para validar o CheckSum de um determinado registo
    ''' </summary>
    ''' <returns>String</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Vl_Resultado")
        SQL.AppendLine("      ,Vl_Resultado01")
        SQL.AppendLine("      ,Vl_Resultado02")
        SQL.AppendLine("      ,Vl_Resultado03")
        SQL.AppendLine("      ,Vl_Resultado04")
        SQL.AppendLine("      ,Vl_Resultado05")
        SQL.AppendLine("      ,Vl_Resultado06")
        SQL.AppendLine("      ,Vl_Resultado07")
        SQL.AppendLine("      ,Vl_Resultado08")
        SQL.AppendLine("      ,Vl_Resultado09")
        SQL.AppendLine("      ,Vl_Resultado10")
        SQL.AppendLine("      ,Vl_Resultado11")
        SQL.AppendLine("      ,Vl_Resultado12")
        ' The row is identified by the same five underscore-named key parameters used by the
        ' update and delete, so the same parameter set bound for those statements also fits here.
        SQL.AppendLine("WHERE  Cd_CentroDeResultado = @Cd_CentroDeResultado")
        SQL.AppendLine("       And Cd_ContaGerencial = @Cd_ContaGerencial")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Ano = @No_Ano")
        SQL.AppendLine("       And No_Mes = @No_Mes")

        Return SQL.ToString

    End Function
#End Region

End Class
