''' <summary>
''' Builds the SQL text for the Brinde table. Filter values only decide which named parameters
''' appear, and the caller binds each one.
''' </summary>
Friend Class BrindeDALSQL
    ''' <summary>gera instruções SQL de SELECT para obter o identificador da tabela Brinde</summary>
    ''' <returns>String com instruções SQL de SELECT para obter o identificador da tabela Brinde</returns>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        ' The new code is the current sequence number with Parametro.No_BD appended as digits. For
        ' example, sequence 57 and No_BD 3 give 573. The SELECT runs before the UPDATE in the same
        ' batch, so it returns the number before the increment. Parametro is cross-joined, so each
        ' Parametro row yields one result row. A concatenation larger than the integer range fails
        ' on conversion.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial)  + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        sql.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Brinde'")
        sql.AppendLine("UPDATE SequenciadorGeral ")
        sql.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        sql.AppendLine("WHERE  Nm_Atributo = 'Cd_Brinde'")
        Return sql.ToString
    End Function
    ''' <summary>Retorna uma string com a instrução SQL principal da tabela Brinde</summary>
    ''' <returns>String com a instrução SQL principal da tabela Brinde</returns>
    Friend Shared Function _consultarSQLSelect(Optional CdBrinde As Integer = 0,
                                               Optional CdPessoaUsuaria As Integer = 0,
                                               Optional NmBrinde As String = "",
                                               Optional IcDisponivelParaResgateDePontosFidelidade As Integer = -1) As String
        ' CdBrinde and CdPessoaUsuaria use 0 for "no filter". The flag uses -1, so 0 is a real
        ' value to filter on. NmBrinde is matched with Like and no wildcards are added here, so
        ' the caller's value must carry any % itself. VB compares Nothing as equal to
        ' String.Empty, so Nothing also means no name filter.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Brinde.Cd_Brinde,")
        sql.AppendLine("       Brinde.Cd_PessoaUsuaria,")
        sql.AppendLine("       Brinde.Ic_DisponivelParaResgateDePontosFidelidade,")
        sql.AppendLine("       Brinde.Ic_Sincronizado,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       Brinde.Qt_Ponto,")
        ' The checksum covers only the Brinde columns, since there are no joins.
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Brinde")
        If CdBrinde <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_Brinde=@CdBrinde")
        End If
        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NmBrinde <> String.Empty Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Nm_Brinde Like @NmBrinde")
        End If
        If IcDisponivelParaResgateDePontosFidelidade <> -1 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Ic_DisponivelParaResgateDePontosFidelidade=@IcDisponivelParaResgateDePontosFidelidade")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da tabela Brinde</returns>
    Friend Shared Function _obterSQLSelect(ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Filters only by the two keys. A 0 drops its condition, so with both at 0 every gift of
        ' every PessoaUsuaria is returned.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Brinde.Cd_Brinde,")
        sql.AppendLine("       Brinde.Cd_PessoaUsuaria,")
        sql.AppendLine("       Brinde.Ic_DisponivelParaResgateDePontosFidelidade,")
        sql.AppendLine("       Brinde.Ic_Sincronizado,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       Brinde.Qt_Ponto,")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Brinde")
        If CdBrinde <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_Brinde=@CdBrinde")
        End If
        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da tabela Brinde para retorno da coluna de existencia da tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da tabela Brinde para retorno da coluna de existencia da tabela Brinde</returns>
    Friend Shared Function _existeSQLSelect(ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' Returns the row without a checksum. Callers test whether any row comes back.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       Brinde.Cd_PessoaUsuaria,")
        sql.AppendLine("       Brinde.Cd_Brinde,")
        sql.AppendLine("       Brinde.Ic_DisponivelParaResgateDePontosFidelidade,")
        sql.AppendLine("       Brinde.Ic_Sincronizado,")
        sql.AppendLine("       Brinde.Nm_Brinde,")
        sql.AppendLine("       Brinde.Qt_Ponto")
        sql.AppendLine("FROM   Brinde")
        If CdBrinde <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_Brinde=@CdBrinde")
        End If
        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de SELECT da NoCheckSum da tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de SELECT da NoCheckSum da tabela Brinde</returns>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBrinde As Integer, ByRef CdPessoaUsuaria As Integer) As String
        ' With a single table and no joins, this equals the No_CheckSum the other Brinde selects
        ' return for the same row.
        Dim sql As New System.Text.StringBuilder
        Dim flgCondicao As Boolean
        sql.AppendLine("SELECT ")
        sql.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sql.AppendLine("FROM   Brinde")
        If CdBrinde <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_Brinde=@CdBrinde")
        End If
        If CdPessoaUsuaria <> 0 Then
            If flgCondicao = False Then
                sql.AppendLine("WHERE    ")
                flgCondicao = True
            Else
                sql.AppendLine("         And ")
            End If
            sql.AppendLine("Brinde.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de INSERT na tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de INSERT na tabela Brinde</returns>
    Friend Shared Function _consultarSQLInsert() As String
        ' Cd_Brinde is supplied by the caller; this class can produce one through
        ' _consultarSQLSelectIdentificador. No_CheckSumPAF is not set by this statement.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("INSERT INTO Brinde")
        sql.AppendLine("           (Cd_Brinde")
        sql.AppendLine("           ,Cd_PessoaUsuaria")
        sql.AppendLine("           ,Ic_DisponivelParaResgateDePontosFidelidade")
        sql.AppendLine("           ,Ic_Sincronizado")
        sql.AppendLine("           ,Nm_Brinde")
        sql.AppendLine("           ,Qt_Ponto)")
        sql.AppendLine("VALUES")
        sql.AppendLine("           (@Cd_Brinde")
        sql.AppendLine("           ,@Cd_PessoaUsuaria")
        sql.AppendLine("           ,@Ic_DisponivelParaResgateDePontosFidelidade")
        sql.AppendLine("           ,@Ic_Sincronizado")
        sql.AppendLine("           ,@Nm_Brinde")
        sql.AppendLine("           ,@Qt_Ponto)")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de UPDATE na tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de UPDATE na tabela Brinde</returns>
    Friend Shared Function _consultarSQLUpdate() As String
        ' The two keys only locate the row and are never changed. When no row matches, nothing is
        ' updated and no error is raised.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update Brinde")
        sql.AppendLine("SET    Ic_DisponivelParaResgateDePontosFidelidade = @Ic_DisponivelParaResgateDePontosFidelidade")
        sql.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Brinde = @Nm_Brinde")
        sql.AppendLine("      ,Qt_Ponto = @Qt_Ponto")
        sql.AppendLine("WHERE  Cd_Brinde = @Cd_Brinde")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Gera instruções SQL de DELETE na tabela Brinde
    ''' </summary>
    ''' <returns>String com instruções SQL de DELETE na tabela Brinde</returns>
    Friend Shared Function _consultarSQLDelete() As String
        ' A BrindeConcedido row still pointing at a deleted gift stops appearing in the
        ' BrindeConcedido queries, which INNER JOIN Brinde.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("DELETE ")
        sql.AppendLine("FROM   Brinde")
        sql.AppendLine("WHERE  Cd_Brinde = @Cd_Brinde")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlUpDateCheckSumDeRegistroPAFSQL da classe Brinde
    ''' </summary>
    ''' <returns>String com a instrução SqlUpDateCheckSumDeRegistroPAFSQL da classe Brinde</returns>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("Update Brinde")
        sql.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Brinde")
        sql.AppendLine("WHERE  Cd_Brinde = @Cd_Brinde")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlUpDateCheckSumDeTabelaPAFSQL da classe Brinde
    ''' </summary>
    ''' <returns>String com a instrução SqlUpDateCheckSumDeTabelaPAFSQL da classe Brinde</returns>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        ' Stores the row count of the whole Brinde table. It has to run after every insert and
        ' delete, or the validation reports a difference. When CheckSumTabela has no 'Brinde' row,
        ' nothing is updated.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("UPDATE CheckSumTabela")
        sql.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM Brinde)")
        sql.AppendLine("WHERE  Nm_Tabela = 'Brinde'")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlValidarCheckSumDeTabelaPAFSQL da classe Brinde
    ''' </summary>
    ''' <returns>String com a instrução SqlValidarCheckSumDeTabelaPAFSQL da classe Brinde</returns>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        ' Returns the current count minus the stored count, and 0 means they agree. The result is
        ' NULL when CheckSumTabela has no 'Brinde' row, and the subquery raises an error when
        ' there is more than one.
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sql.AppendLine("                             FROM   CheckSumTabela")
        sql.AppendLine("                            WHERE  Nm_Tabela = 'Brinde') As Qt_DiferencaCheckSum")
        sql.AppendLine("FROM   Brinde")
        Return sql.ToString
    End Function
    ''' <summary>
    ''' Retorna uma string com a instrução SqlValidarCheckSumDeRegistroPAFSQL da classe Brinde
    ''' </summary>
    ''' <returns>String com a instrução SqlValidarCheckSumDeRegistroPAFSQL da classe Brinde</returns>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        sql.AppendLine("      ,Nm_Brinde")
        sql.AppendLine("WHERE  Cd_Brinde = @Cd_Brinde")
        sql.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return sql.ToString
    End Function
End Class
