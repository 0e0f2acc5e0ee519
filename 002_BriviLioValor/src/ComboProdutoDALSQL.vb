' Builds SQL Server command text for the ComboProduto table, plus statements that store and
' compare checksum values in ComboProduto.No_CheckSumPAF and CheckSumTabela. The identifier query
' reads the Cd_ComboProduto sequence from SequenciadorGeral, appends the database number and
' advances the sequence. Select builders add a condition only for arguments that differ from their
' defaults. Write commands key on Cd_ComboProduto together with Cd_PessoaUsuaria. The table-level
' pair records the row count and later returns the current count minus the recorded one, while the
' row-level pair does the same with a per-row BINARY_CHECKSUM.
Imports System.Text

Friend Class ComboProdutoDALSQL

#Region "Consultar"
    ''' <summary>
    ''' Uses the same numbering as the ComandaEletronica identifier. For example, No_Sequencial 7
    ''' with No_BD 12 gives '7' + '' + '12' = 712, because Replicate with a count of 0 returns an
    ''' empty string, and the sequence then moves to 8. The select and update run as separate
    ''' statements with no transaction or lock hints, and the value returned is the one read before
    ''' the increment.
    ''' </summary>
    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select Convert(integer, Convert(Varchar,SequenciadorGeral.No_Sequencial) +  Replicate('0',2 - Len(Convert(Varchar,Parametro.No_BD))) + Convert(Varchar,Parametro.No_BD)) As No_Sequencial")
        SQL.AppendLine("FROM    SequenciadorGeral, Parametro  ")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ComboProduto'")
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'Cd_ComboProduto'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Each argument has its own no-filter value: 0 for the two codes, an empty string for the name
    ''' and -1 for IcAtivo. IcAtivo needs -1 because 0 is a value it can legitimately filter on.
    ''' </summary>
    Friend Shared Function _consultarSQLSelect(Optional ByVal CdComboProduto As Integer = Nothing _
                                              , Optional ByVal CdPessoaUsuaria As Integer = Nothing _
                                              , Optional ByVal NmComboProduto As String = "" _
                                              , Optional ByVal IcAtivo As Integer = -1) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       ComboProduto.Cd_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComboProduto.Ic_Sincronizado,")
        SQL.AppendLine("       ComboProduto.Nm_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Vl_Preco,")
        SQL.AppendLine("       ComboProduto.Im_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Ic_Ativo,")
        ' BINARY_CHECKSUM(*) covers every column of the row, not just those selected above.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComboProduto")
        ' As in the other builders, this flag decides between WHERE and And for each condition, in
        ' argument order.
        Dim Where As Boolean
        If CdComboProduto <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        If NmComboProduto <> String.Empty Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' Like is used without adding wildcards, so the caller must put any % into the
            ' @NmComboProduto value. Without a wildcard, the condition matches the name as given.
            SQL.AppendLine("ComboProduto.Nm_ComboProduto Like @NmComboProduto")
        End If
        If IcAtivo <> -1 Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            ' IsNull maps a NULL Ic_Ativo to 0, so @IcAtivo = 0 also returns rows whose Ic_Ativo
            ' was never set, while @IcAtivo = 1 returns only rows stored as 1.
            SQL.AppendLine("IsNull(ComboProduto.Ic_Ativo,0) = @IcAtivo")
        End If
        Return SQL.ToString
    End Function

#End Region

#Region "Obter"
    ''' <summary>
    ''' Takes both codes but no name or status filter. Either code at 0 drops its condition, and
    ''' both at 0 return the whole table.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdComboProduto As Integer _
                                          , ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select ")
        SQL.AppendLine("       ComboProduto.Cd_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComboProduto.Ic_Sincronizado,")
        SQL.AppendLine("       ComboProduto.Nm_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Vl_Preco,")
        SQL.AppendLine("       ComboProduto.Im_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Ic_Ativo,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComboProduto")
        Dim Where As Boolean
        If CdComboProduto <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "Existe"
    ''' <summary>
    ''' Lists Cd_PessoaUsuaria before Cd_ComboProduto and omits the checksum, so code reading this
    ''' result cannot assume the column order of the other selects.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdComboProduto As Integer _
                                           , ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select ")
        SQL.AppendLine("       ComboProduto.Cd_PessoaUsuaria,")
        SQL.AppendLine("       ComboProduto.Cd_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Ic_Sincronizado,")
        SQL.AppendLine("       ComboProduto.Nm_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Vl_Preco,")
        SQL.AppendLine("       ComboProduto.Im_ComboProduto,")
        SQL.AppendLine("       ComboProduto.Ic_Ativo")
        SQL.AppendLine("FROM   ComboProduto")
        Dim Where As Boolean
        If CdComboProduto <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "ObterNoCheckSum"
    ''' <summary>
    ''' Returns only the checksum column, filtered by the same two optional codes.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdComboProduto As Integer _
                                                    , ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Select ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   ComboProduto")
        Dim Where As Boolean
        If CdComboProduto <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_ComboProduto=@CdComboProduto")
        End If
        If CdPessoaUsuaria <> Nothing Then
            If Not Where Then
                SQL.AppendLine("WHERE    ")
                Where = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("ComboProduto.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If
        Return SQL.ToString
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' All seven columns are written, Cd_ComboProduto included, so the code is supplied by the
    ''' caller rather than generated by this statement.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("INSERT INTO ComboProduto")
        SQL.AppendLine("           (Cd_ComboProduto")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_ComboProduto")
        SQL.AppendLine("           ,Vl_Preco")
        SQL.AppendLine("           ,Im_ComboProduto")
        SQL.AppendLine("           ,Ic_Ativo)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_ComboProduto")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_ComboProduto")
        SQL.AppendLine("           ,@Vl_Preco")
        SQL.AppendLine("           ,@Im_ComboProduto")
        SQL.AppendLine("           ,@Ic_Ativo)")
        Return SQL.ToString
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Rewrites every non-key column, so the caller must pass current values for all five,
    ''' including any it does not intend to change.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update ComboProduto")
        SQL.AppendLine("Set    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ComboProduto = @Nm_ComboProduto")
        SQL.AppendLine("      ,Vl_Preco = @Vl_Preco")
        SQL.AppendLine("      ,Im_ComboProduto =@Im_ComboProduto")
        SQL.AppendLine("      ,Ic_Ativo =@Ic_Ativo")
        SQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes by the full key pair. Neither condition is optional here.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   ComboProduto")
        SQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function

#End Region

#Region "Registro PAF - Calcular Dígito Verificador do Registro"
    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM taken over a fixed literal together with
    ''' Ic_Sincronizado, Nm_ComboProduto and Vl_Preco, for the row picked by the key pair.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("Update ComboProduto")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ComboProduto")
        SQL.AppendLine("      ,Vl_Preco")
        SQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
#End Region

#Region "Tabela PAF - Calcular Dígito Verificador da Tabela"
    ''' <summary>
    ''' The table-level value is the row count. With 25 rows, No_CheckSum in the CheckSumTabela row
    ''' named ComboProduto becomes 25, and an empty table stores 0.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM ComboProduto)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'ComboProduto'")
        Return SQL.ToString
    End Function
#End Region

#Region "Tabela PAF - Validar Dígito Verificador da Tabela"
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New StringBuilder
        ' Returns the current row count minus the recorded value, so 0 means the count still
        ' matches. For example, 26 rows against a recorded 25 gives 1. A missing CheckSumTabela
        ' row makes the subquery NULL, and so the result is NULL.
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'ComboProduto') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   ComboProduto")
        Return SQL.ToString
    End Function
#End Region

#Region "Registro PAF - Validar Dígito Verificador do Registro"
    ''' <summary>
    ''' Subtracts a freshly computed checksum over the same literal and columns from the stored
    ''' No_ChecksumPAF, so 0 means the checked columns of that row match what was last recorded.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca'Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ComboProduto")
        SQL.AppendLine("      ,Vl_Preco")
        SQL.AppendLine("WHERE  Cd_ComboProduto = @Cd_ComboProduto")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
#End Region

End Class
