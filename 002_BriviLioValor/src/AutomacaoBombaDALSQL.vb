Friend Class AutomacaoBombaDALSQL

#Region "Consultar"

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim sbComando As New System.Text.StringBuilder

        Return sbComando.ToString()
        
    End Function
    
    Friend Shared Function _consultarSQLSelect(Optional CdAutomacaoBomba As Int32 = 0, Optional CdPessoaUsuaria As Int32 = 0) As String
        Dim sbComando As New System.Text.StringBuilder
        
        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AutomacaoBomba.Cd_AutomacaoBomba,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_ModeloAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_PessoaUsuaria,")
        sbComando.AppendLine("       AutomacaoBomba.Dt_UltimoVerificacaoSemAbastecimento,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ConfirmarPrecoNaAlteracao,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarAbastecimentoDasDiferencasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarErroNasDiferencasNegativasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_Sincronizado,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Nm_ComputadorAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.No_CompativelPreset,")
        sbComando.AppendLine("       AutomacaoBomba.No_ContadorAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.No_IP,")
        sbComando.AppendLine("       AutomacaoBomba.No_ModoEncontrarQuantidade,")
        sbComando.AppendLine("       AutomacaoBomba.No_PortaAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_AbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_TempoVerificarAbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ExcluirCartaoFechamentoCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.No_Porta,")
        ' BINARY_CHECKSUM(*) covers every column of the table row, including any not listed above.
        ' It matches the expression in _obterNoCheckSumSQLSelect under the same filter, so the two
        ' values can be compared to spot a changed row.
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' The NoLock hint reads without taking shared locks, so the result can include changes
        ' from transactions that are not yet committed.
        sbComando.AppendLine("FROM   AutomacaoBomba With (NoLock)")

        ' Records whether WHERE has been written, so that when both codes are set the second
        ' condition gets And instead of a second WHERE.
        Dim blnAdicionouWhere As Boolean
        
        If (CdAutomacaoBomba<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            ' Uses exact equality, unlike the Like match used for AtividadeEconomica codes.
            sbComando.AppendLine("AutomacaoBomba.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        ' Checked after the first filter, so when both codes are non-zero blnAdicionouWhere is
        ' already True and this condition is appended with And.
        If (CdPessoaUsuaria<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Obter"
    ''' <summary>
    ''' Builds exactly the same text as _consultarSQLSelect. Here both codes must be passed, but
    ''' zero still drops the matching condition, and the ByRef arguments are not changed.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AutomacaoBomba.Cd_AutomacaoBomba,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_ModeloAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_PessoaUsuaria,")
        sbComando.AppendLine("       AutomacaoBomba.Dt_UltimoVerificacaoSemAbastecimento,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ConfirmarPrecoNaAlteracao,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarAbastecimentoDasDiferencasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarErroNasDiferencasNegativasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_Sincronizado,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Nm_ComputadorAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.No_CompativelPreset,")
        sbComando.AppendLine("       AutomacaoBomba.No_ContadorAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.No_IP,")
        sbComando.AppendLine("       AutomacaoBomba.No_ModoEncontrarQuantidade,")
        sbComando.AppendLine("       AutomacaoBomba.No_PortaAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_AbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_TempoVerificarAbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ExcluirCartaoFechamentoCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.No_Porta,")
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbComando.AppendLine("FROM   AutomacaoBomba With (NoLock)")

        Dim blnAdicionouWhere As Boolean

        If (CdAutomacaoBomba<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If (CdPessoaUsuaria<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Existe"
    ''' <summary>
    ''' Filters the same way as the other reads but returns no checksum column.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sbComando As New System.Text.StringBuilder

        ' Cd_PessoaUsuaria comes first here, unlike the other reads, so a caller that reads this
        ' result by position rather than by name sees a different column order.
        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       AutomacaoBomba.Cd_PessoaUsuaria,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_AutomacaoBomba,")
        sbComando.AppendLine("       AutomacaoBomba.Cd_ModeloAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.Dt_UltimoVerificacaoSemAbastecimento,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ConfirmarPrecoNaAlteracao,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarAbastecimentoDasDiferencasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_GerarErroNasDiferencasNegativasDeEncerrante,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_Sincronizado,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_VerificarGabAntesFecharCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.Nm_ComputadorAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.No_CompativelPreset,")
        sbComando.AppendLine("       AutomacaoBomba.No_ContadorAutomacaoBombas,")
        sbComando.AppendLine("       AutomacaoBomba.No_IP,")
        sbComando.AppendLine("       AutomacaoBomba.No_ModoEncontrarQuantidade,")
        sbComando.AppendLine("       AutomacaoBomba.No_PortaAutomacao,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_AbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Qt_TempoVerificarAbastecimentosPerdidos,")
        sbComando.AppendLine("       AutomacaoBomba.Ic_ExcluirCartaoFechamentoCaixa,")
        sbComando.AppendLine("       AutomacaoBomba.No_Porta")
        sbComando.AppendLine("FROM   AutomacaoBomba With (NoLock)")

        Dim blnAdicionouWhere As Boolean

        If (CdAutomacaoBomba<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If (CdPessoaUsuaria<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Obter NoCheckSum"

    ''' <summary>
    ''' Returns only the row checksum for the filtered rows. A value that differs from a No_CheckSum
    ''' read earlier shows that some column changed. With both codes zero, it returns one checksum
    ''' per row of the table.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdAutomacaoBomba As Int32, ByRef CdPessoaUsuaria As Int32) As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT ")
        sbComando.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        sbComando.AppendLine("FROM   AutomacaoBomba With (NoLock)")

        Dim blnAdicionouWhere As Boolean

        If (CdAutomacaoBomba<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_AutomacaoBomba=@CdAutomacaoBomba")
        End If

        If (CdPessoaUsuaria<>0) Then
            If (blnAdicionouWhere) Then
                sbComando.AppendLine("         And ")
            Else
                sbComando.AppendLine("WHERE    ")
                blnAdicionouWhere = True
            End If
            sbComando.AppendLine("AutomacaoBomba.Cd_PessoaUsuaria=@CdPessoaUsuaria")
        End If

        Return sbComando.ToString()
    End Function
#End Region

#Region "Salvar"

#Region "Inserir"
    ''' <summary>
    ''' Inserts all 20 columns, including both key parts. The VALUES list mirrors the column list in
    ''' order, and each parameter is named as its column with a leading @, unlike the names used by
    ''' the read builders.
    ''' </summary>
    Friend Shared Function _consultarSQLInsert() As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("INSERT INTO AutomacaoBomba")
        sbComando.AppendLine("           (Cd_AutomacaoBomba")
        sbComando.AppendLine("           ,Cd_ModeloAutomacaoBombas")
        sbComando.AppendLine("           ,Cd_PessoaUsuaria")
        sbComando.AppendLine("           ,Dt_UltimoVerificacaoSemAbastecimento")
        sbComando.AppendLine("           ,Ic_BloquearBicoQuandoFecharCaixa")
        sbComando.AppendLine("           ,Ic_ConfirmarPrecoNaAlteracao")
        sbComando.AppendLine("           ,Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
        sbComando.AppendLine("           ,Ic_GerarErroNasDiferencasNegativasDeEncerrante")
        sbComando.AppendLine("           ,Ic_Sincronizado")
        sbComando.AppendLine("           ,Ic_VerificarGabAntesFecharCaixa")
        sbComando.AppendLine("           ,Nm_ComputadorAutomacao")
        sbComando.AppendLine("           ,No_CompativelPreset")
        sbComando.AppendLine("           ,No_ContadorAutomacaoBombas")
        sbComando.AppendLine("           ,No_IP")
        sbComando.AppendLine("           ,No_ModoEncontrarQuantidade")
        sbComando.AppendLine("           ,No_PortaAutomacao")
        sbComando.AppendLine("           ,Qt_AbastecimentosPerdidos")
        sbComando.AppendLine("           ,Qt_TempoVerificarAbastecimentosPerdidos")
        sbComando.AppendLine("           ,Ic_ExcluirCartaoFechamentoCaixa")
        sbComando.AppendLine("           ,No_Porta)")
        sbComando.AppendLine("VALUES")
        sbComando.AppendLine("           (@Cd_AutomacaoBomba")
        sbComando.AppendLine("           ,@Cd_ModeloAutomacaoBombas")
        sbComando.AppendLine("           ,@Cd_PessoaUsuaria")
        sbComando.AppendLine("           ,@Dt_UltimoVerificacaoSemAbastecimento")
        sbComando.AppendLine("           ,@Ic_BloquearBicoQuandoFecharCaixa")
        sbComando.AppendLine("           ,@Ic_ConfirmarPrecoNaAlteracao")
        sbComando.AppendLine("           ,@Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
        sbComando.AppendLine("           ,@Ic_GerarErroNasDiferencasNegativasDeEncerrante")
        sbComando.AppendLine("           ,@Ic_Sincronizado")
        sbComando.AppendLine("           ,@Ic_VerificarGabAntesFecharCaixa")
        sbComando.AppendLine("           ,@Nm_ComputadorAutomacao")
        sbComando.AppendLine("           ,@No_CompativelPreset")
        sbComando.AppendLine("           ,@No_ContadorAutomacaoBombas")
        sbComando.AppendLine("           ,@No_IP")
        sbComando.AppendLine("           ,@No_ModoEncontrarQuantidade")
        sbComando.AppendLine("           ,@No_PortaAutomacao")
        sbComando.AppendLine("           ,@Qt_AbastecimentosPerdidos")
        sbComando.AppendLine("           ,@Qt_TempoVerificarAbastecimentosPerdidos")
        sbComando.AppendLine("           ,@Ic_ExcluirCartaoFechamentoCaixa")
        sbComando.AppendLine("           ,@No_Porta)")
        Return sbComando.ToString()
	End Function
#End Region

#Region "Atualizar"
    Friend Shared Function _consultarSQLUpdate() As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("Update AutomacaoBomba")
        sbComando.AppendLine("SET    Cd_ModeloAutomacaoBombas = @Cd_ModeloAutomacaoBombas")
        sbComando.AppendLine("      ,Dt_UltimoVerificacaoSemAbastecimento = @Dt_UltimoVerificacaoSemAbastecimento")
        sbComando.AppendLine("      ,Ic_BloquearBicoQuandoFecharCaixa = @Ic_BloquearBicoQuandoFecharCaixa")
        sbComando.AppendLine("      ,Ic_ConfirmarPrecoNaAlteracao = @Ic_ConfirmarPrecoNaAlteracao")
        sbComando.AppendLine("      ,Ic_GerarAbastecimentoDasDiferencasDeEncerrante = @Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
        sbComando.AppendLine("      ,Ic_GerarErroNasDiferencasNegativasDeEncerrante = @Ic_GerarErroNasDiferencasNegativasDeEncerrante")
        sbComando.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        sbComando.AppendLine("      ,Ic_VerificarGabAntesFecharCaixa = @Ic_VerificarGabAntesFecharCaixa")
        sbComando.AppendLine("      ,Nm_ComputadorAutomacao = @Nm_ComputadorAutomacao")
        sbComando.AppendLine("      ,No_CompativelPreset = @No_CompativelPreset")
        sbComando.AppendLine("      ,No_ContadorAutomacaoBombas = @No_ContadorAutomacaoBombas")
        sbComando.AppendLine("      ,No_IP = @No_IP")
        sbComando.AppendLine("      ,No_ModoEncontrarQuantidade = @No_ModoEncontrarQuantidade")
        sbComando.AppendLine("      ,No_PortaAutomacao = @No_PortaAutomacao")
        sbComando.AppendLine("      ,Qt_AbastecimentosPerdidos = @Qt_AbastecimentosPerdidos")
        sbComando.AppendLine("      ,Qt_TempoVerificarAbastecimentosPerdidos = @Qt_TempoVerificarAbastecimentosPerdidos")
        sbComando.AppendLine("      ,Ic_ExcluirCartaoFechamentoCaixa = @Ic_ExcluirCartaoFechamentoCaixa")
        sbComando.AppendLine("      ,No_Porta = @No_Porta")
        sbComando.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        sbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sbComando.ToString()
    End Function
#End Region

#End Region

#Region "Remover"
    ''' <summary>
    ''' Deletes only the row matching both key parts; a pair with no row deletes nothing.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("DELETE ")
        sbComando.AppendLine("FROM   AutomacaoBomba")
        sbComando.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        sbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sbComando.ToString()
    End Function

#End Region

#Region "PAF"

    Friend shared Function SelectObterComputadorDaAtomacao() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("Select Nm_ComputadorAutomacao")
        sbComando.AppendLine("From   AutomacaoBomba")
        sbComando.AppendLine("Where  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        sbComando.AppendLine("       And Cd_AutomacaoBomba = @Cd_AutomacaoBomba")

        Return sbComando.ToString()
    End Function

    Friend Shared Function SelectVerificarDiferencaDeContadorAbastecimentoEAutomacao() As String

        Dim sbComando As New System.Text.StringBuilder

        ' Returns one unnamed value: the No_Contador of the Abastecimento row with the highest
        ' Cd_Abastecimento minus No_ContadorAutomacaoBombas, for example 1050 - 1047 = 3. Both
        ' parts are scalar subqueries, and the AutomacaoBomba one has no filter, so that table
        ' must hold at most one row. An empty table on either side makes the result NULL.
        sbComando.AppendLine("Select (Select Top 1 No_Contador From Abastecimento Order By Cd_Abastecimento desc) - (Select No_ContadorAutomacaoBombas From AutomacaoBomba)")

        Return sbComando.ToString()

    End Function

    ''' <summary>
    ''' Stores in No_CheckSumPAF a BINARY_CHECKSUM over a fixed literal and 13 listed columns for
    ''' one key pair. Dt_UltimoVerificacaoSemAbastecimento, Ic_ConfirmarPrecoNaAlteracao,
    ''' Ic_VerificarGabAntesFecharCaixa, Ic_ExcluirCartaoFechamentoCaixa and No_Porta are left out,
    ''' so changing them does not affect the stored value. This includes the time stamp set by
    ''' AtualizarDtUltimoVerificacaoSemAbastecimentoSQL. The list must match
    ''' _selectValidarCheckSumDeRegistroPAFSQL in content and order.
    ''' </summary>
    Friend shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("Update AutomacaoBomba")
        sbComando.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca'Cd_ModeloAutomacaoBombas")
        sbComando.AppendLine("      ,Ic_BloquearBicoQuandoFecharCaixa")
        sbComando.AppendLine("      ,Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
        sbComando.AppendLine("      ,Ic_GerarErroNasDiferencasNegativasDeEncerrante")
        sbComando.AppendLine("      ,Ic_Sincronizado")
        sbComando.AppendLine("      ,Nm_ComputadorAutomacao")
        sbComando.AppendLine("      ,No_CompativelPreset")
        sbComando.AppendLine("      ,No_ContadorAutomacaoBombas")
        sbComando.AppendLine("      ,No_IP")
        sbComando.AppendLine("      ,No_ModoEncontrarQuantidade")
        sbComando.AppendLine("      ,No_PortaAutomacao")
        sbComando.AppendLine("      ,Qt_AbastecimentosPerdidos")
        sbComando.AppendLine("      ,Qt_TempoVerificarAbastecimentosPerdidos")
        sbComando.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        sbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sbComando.ToString()
    End Function

    ''' <summary>
    ''' Stores the current row count of AutomacaoBomba, not a hash, in the CheckSumTabela row named
    ''' 'AutomacaoBomba'; nothing is updated if that row is missing.
    ''' </summary>
    Friend shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("UPDATE CheckSumTabela")
        sbComando.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(*),0) FROM AutomacaoBomba)")
        sbComando.AppendLine("WHERE  Nm_Tabela = 'AutomacaoBomba'")

        Return sbComando.ToString()
    End Function

    ''' <summary>
    ''' Returns the current row count minus the stored count: stored 2 and now 3 gives 1, and 0
    ''' means rows were neither added nor removed on balance. Edits to existing rows do not change
    ''' this value. A missing CheckSumTabela row makes the subquery and the result NULL.
    ''' </summary>
    Friend shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT IsNull(Count(*),0) - (SELECT CheckSumTabela.No_CheckSum")
        sbComando.AppendLine("                             FROM   CheckSumTabela")
        sbComando.AppendLine("                            WHERE  Nm_Tabela = 'AutomacaoBomba') As Qt_DiferencaCheckSum")
        sbComando.AppendLine("FROM   AutomacaoBomba")

        Return sbComando.ToString()
    End Function

    ''' <summary>
    ''' Recomputes the same checksum for one key pair and subtracts it from No_ChecksumPAF. A result
    ''' of 0 means the 13 listed columns hash as they did when stored, and any other value means at
    ''' least one of them changed. A pair with no row returns no rows, and a NULL stored value gives
    ''' NULL.
    ''' </summary>
    Friend shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("SELECT No_ChecksumPAF - BINARY_CHECKSUM('na67ca',Cd_ModeloAutomacaoBombas")
        sbComando.AppendLine("      ,Ic_BloquearBicoQuandoFecharCaixa")
        sbComando.AppendLine("      ,Ic_GerarAbastecimentoDasDiferencasDeEncerrante")
        sbComando.AppendLine("      ,Ic_GerarErroNasDiferencasNegativasDeEncerrante")
        sbComando.AppendLine("      ,Ic_Sincronizado")
        sbComando.AppendLine("      ,Nm_ComputadorAutomacao")
        sbComando.AppendLine("      ,No_CompativelPreset")
        sbComando.AppendLine("      ,No_ContadorAutomacaoBombas")
        sbComando.AppendLine("      ,No_IP")
        sbComando.AppendLine("      ,No_ModoEncontrarQuantidade")
        sbComando.AppendLine("      ,No_PortaAutomacao")
        sbComando.AppendLine("      ,Qt_AbastecimentosPerdidos")
        sbComando.AppendLine("      ,Qt_TempoVerificarAbastecimentosPerdidos)")
        sbComando.AppendLine("FROM   AutomacaoBomba")
        sbComando.AppendLine("WHERE  Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        sbComando.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")

        Return sbComando.ToString()
    End Function
#End Region

    Friend Shared Function AtualizarDtUltimoVerificacaoSemAbastecimentoSQL() As String
        Dim sbComando As New System.Text.StringBuilder

        sbComando.AppendLine("UPDATE AutomacaoBomba")
        ' GETDATE() takes the database server's current time, not the client's.
        sbComando.AppendLine("Set    Dt_UltimoVerificacaoSemAbastecimento = GETDATE()")
        sbComando.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        sbComando.AppendLine("       And Cd_AutomacaoBomba = @CdAutomacaoBomba")

        Return sbComando.ToString()
    End Function
End Class
