''' <summary>
''' Builds SQL Server statement text for the RespBico table and returns it as a string. Nothing here
''' runs a query or keeps state, so the caller binds the parameters and executes each statement. The
''' select builders add one WHERE condition for each argument that differs from its type's default,
''' joined with And. Insert, update and delete address a single row by Cd_Bico, Cd_Caixa,
''' Cd_PessoaUsuaria and Dt_RespBico. The PAF methods come in pairs: one stores a checksum or row
''' count, and the other reports the difference from a fresh computation.
''' </summary>
Friend Class RespBicoDALSQL

#Region " _consultar "

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder
        Return SQL.ToString()
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBico As System.Byte = Nothing,
                                                       Optional ByVal CdCaixa As System.Int32 = Nothing,
                                                       Optional ByVal CdPessoaUsuaria As System.Int32 = Nothing,
                                                       Optional ByVal DtRespBico As System.DateTime = Nothing) As String
        Dim SQL As New System.Text.StringBuilder 
        
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RespBico.Cd_Bico,")
        SQL.AppendLine("       RespBico.Cd_Caixa,")
        SQL.AppendLine("       RespBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RespBico.Dt_RespBico,")
        SQL.AppendLine("       RespBico.Ic_Sincronizado,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoFechamento,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoFechamento,")
        SQL.AppendLine("       RespBico.Qt_Venda,")
        ' BINARY_CHECKSUM(*) covers every RespBico column, so the value changes when any column of
        ' that row changes.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the result can include changes that other
        ' transactions have not yet committed.
        SQL.AppendLine("FROM   RespBico With (NoLock)")

        ' And_ records whether WHERE has been written. The first active filter writes WHERE and
        ' each later one writes And, so every combination of filters gives valid SQL.
        Dim And_ As Boolean

        If CdBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Bico=@CdBico")
        End If

        If CdCaixa <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtRespBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Dt_RespBico=@DtRespBico")
        End If

        ' Order By comes after the optional WHERE, so it stays valid whether or not any filter was
        ' added; the latest Dt_RespBico comes first.
        SQL.AppendLine("Order By RespBico.Dt_RespBico Desc")

        Return SQL.ToString()
    End Function

#End Region

#Region "obter"
    Friend Shared Function _obterSQLSelect(ByRef CdBico As System.Byte,
                                          ByRef CdCaixa As System.Int32,
                                          ByRef CdPessoaUsuaria As System.Int32,
                                          ByRef DtRespBico As System.DateTime) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RespBico.Cd_Bico,")
        SQL.AppendLine("       RespBico.Cd_Caixa,")
        SQL.AppendLine("       RespBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RespBico.Dt_RespBico,")
        SQL.AppendLine("       RespBico.Ic_Sincronizado,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoFechamento,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoFechamento,")
        SQL.AppendLine("       RespBico.Qt_Venda,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RespBico With (NoLock)")

        Dim And_ As Boolean

        If CdBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Bico=@CdBico")
        End If

        If CdCaixa <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtRespBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Dt_RespBico=@DtRespBico")
        End If

        Return SQL.ToString
    End Function
#End Region

#Region " _existe "

    ''' <summary>
    ''' Uses the same conditional WHERE as the other selects but returns the data columns without a
    ''' checksum. An empty result means no row matches the conditions that were emitted.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBico As System.Byte,
                                            ByRef CdCaixa As System.Int32,
                                            ByRef CdPessoaUsuaria As System.Int32,
                                            ByRef DtRespBico As System.DateTime) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       RespBico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       RespBico.Cd_Bico,")
        SQL.AppendLine("       RespBico.Cd_Caixa,")
        SQL.AppendLine("       RespBico.Dt_RespBico,")
        SQL.AppendLine("       RespBico.Ic_Sincronizado,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteEletronicoFechamento,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoAbertura,")
        SQL.AppendLine("       RespBico.No_EncerranteMecanicoFechamento,")
        SQL.AppendLine("       RespBico.Qt_Venda")
        SQL.AppendLine("FROM   RespBico With (NoLock)")

        Dim And_ As Boolean

        If CdBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Bico=@CdBico")
        End If

        If CdCaixa <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtRespBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Dt_RespBico=@DtRespBico")
        End If

        Return SQL.ToString
    End Function

#End Region

#Region " _obterNoCheckSum "

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) for the matching rows under the same conditional WHERE. The
    ''' value is computed over the same RespBico columns as the No_CheckSum column of
    ''' _consultarSQLSelect and _obterSQLSelect, so the two can be compared for an unchanged row.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBico As System.Byte,
                                                     ByRef CdCaixa As System.Int32,
                                                     ByRef CdPessoaUsuaria As System.Int32,
                                                     ByRef DtRespBico As System.DateTime) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   RespBico With (NoLock)")

        Dim And_ As Boolean

        If CdBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Bico=@CdBico")
        End If

        If CdCaixa <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_Caixa=@CdCaixa")
        End If

        If CdPessoaUsuaria <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        If DtRespBico <> Nothing Then
            If And_ = False Then
                SQL.AppendLine("WHERE    ")
                And_ = True
            Else
                SQL.AppendLine("         And ")
            End If
            SQL.AppendLine("RespBico.Dt_RespBico=@DtRespBico")
        End If

        Return SQL.ToString
    End Function
#End Region

#Region " _alterar "
    Friend Shared Function _alterarRespBicoSQL(ByVal CdPessoaUsuaria As Int32,
                                               ByVal CdBico As Int32,
                                               ByVal CdCaixa As Int32,
                                               ByVal DtRespBico As DateTime,
                                               ByVal NoEncerranteEletronicoFechamento As Decimal,
                                               ByVal NoEncerranteMecanicoFechamento As Decimal,
                                               ByVal QtVenda As Decimal) As String

        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update RespBico")
        SQL.AppendLine("SET    No_EncerranteEletronicoFechamento = @NoEncerranteEletronicoFechamento")
        SQL.AppendLine("      ,No_EncerranteMecanicoFechamento = @NoEncerranteMecanicoFechamento")
        SQL.AppendLine("      ,Qt_Venda = @QtVenda")
        SQL.AppendLine("WHERE  Cd_Bico = @CdBico")
        SQL.AppendLine("       And Cd_Caixa = @CdCaixa")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Dt_RespBico = @DtRespBico")
        Return SQL.ToString
    End Function
#End Region


#Region "Consultar"

    Friend Shared Function _consultarSQLInsert() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("INSERT INTO RespBico")
        SQL.AppendLine("           (Cd_Bico")
        SQL.AppendLine("           ,Cd_Caixa")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Dt_RespBico")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,No_EncerranteEletronicoAbertura")
        SQL.AppendLine("           ,No_EncerranteEletronicoFechamento")
        SQL.AppendLine("           ,No_EncerranteMecanicoAbertura")
        SQL.AppendLine("           ,No_EncerranteMecanicoFechamento")
        SQL.AppendLine("           ,Qt_Venda)")
        SQL.AppendLine("VALUES")
        SQL.AppendLine("           (@Cd_Bico")
        SQL.AppendLine("           ,@Cd_Caixa")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Dt_RespBico")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@No_EncerranteEletronicoAbertura")
        SQL.AppendLine("           ,@No_EncerranteEletronicoFechamento")
        SQL.AppendLine("           ,@No_EncerranteMecanicoAbertura")
        SQL.AppendLine("           ,@No_EncerranteMecanicoFechamento")
        SQL.AppendLine("           ,@Qt_Venda)")
        Return SQL.ToString()
    End Function

#End Region

#Region " Alterar "

    ''' <summary>
    ''' Overwrites every non-key column of the row that matches all four keys. When no row matches,
    ''' the statement affects zero rows and raises no error.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update RespBico")

        SQL.AppendLine("SET    Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,No_EncerranteEletronicoAbertura = @No_EncerranteEletronicoAbertura")
        SQL.AppendLine("      ,No_EncerranteEletronicoFechamento = @No_EncerranteEletronicoFechamento")
        SQL.AppendLine("      ,No_EncerranteMecanicoAbertura = @No_EncerranteMecanicoAbertura")
        SQL.AppendLine("      ,No_EncerranteMecanicoFechamento = @No_EncerranteMecanicoFechamento")
        SQL.AppendLine("      ,Qt_Venda = @Qt_Venda")

        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_RespBico = @Dt_RespBico")
        Return SQL.ToString
    End Function

#End Region

#Region " _consultar "

    ''' <summary>
    ''' Deletes only rows whose Cd_Bico, Cd_Caixa, Cd_PessoaUsuaria and Dt_RespBico all equal the
    ''' bound values.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   RespBico")
        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_RespBico = @Dt_RespBico")
        Return SQL.ToString
    End Function

#End Region

#Region " PAF "

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM of a fixed string literal followed by the six
    ''' non-key columns of one row; the key columns are not part of it.
    ''' _selectValidarCheckSumDeRegistroPAFSQL recomputes the same expression, so the literal and
    ''' the column list must stay identical in both methods or validation cannot return zero.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("Update RespBico")
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        SQL.AppendLine("      ,No_EncerranteEletronicoAbertura")
        SQL.AppendLine("      ,No_EncerranteEletronicoFechamento")
        SQL.AppendLine("      ,No_EncerranteMecanicoAbertura")
        SQL.AppendLine("      ,No_EncerranteMecanicoFechamento")
        SQL.AppendLine("      ,Qt_Venda)")
        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_RespBico = @Dt_RespBico")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Writes the current RespBico row count into the CheckSumTabela row named 'RespBico'. If that
    ''' row does not exist, nothing is updated. Example: right after the 120th row is inserted, this
    ''' stores 120.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("UPDATE CheckSumTabela")
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM RespBico)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'RespBico'")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns the current count minus the stored count as Qt_DiferencaCheckSum. Example: with 120
    ''' stored and one row deleted without refreshing, the result is 119 - 120 = -1. With no
    ''' 'RespBico' row in CheckSumTabela, the subquery yields NULL and so does the difference. More
    ''' than one such row makes the subquery fail.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                             FROM   CheckSumTabela")
        SQL.AppendLine("                            WHERE  Nm_Tabela = 'RespBico') As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   RespBico")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Subtracts the recomputed checksum from the stored No_ChecksumPAF of one row. 0 means the six
    ''' columns still match the last stamp; any other value means they changed afterwards. The
    ''' result is NULL for a row that was never stamped, and no row is returned when the key matches
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String
        Dim SQL As New System.Text.StringBuilder
        SQL.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Ic_Sincronizado")
        SQL.AppendLine("      ,No_EncerranteEletronicoAbertura")
        SQL.AppendLine("      ,No_EncerranteEletronicoFechamento")
        SQL.AppendLine("      ,No_EncerranteMecanicoAbertura")
        SQL.AppendLine("      ,No_EncerranteMecanicoFechamento")
        SQL.AppendLine("      ,Qt_Venda)")
        SQL.AppendLine("FROM   RespBico")
        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Dt_RespBico = @Dt_RespBico")
        Return SQL.ToString
    End Function

#End Region

End Class
