Friend Class BicoDALSQL

    Friend Shared Function _consultarSQLSelectIdentificador() As String
        Dim SQL As New System.Text.StringBuilder

        Return SQL.ToString
    End Function

    Friend Shared Function _consultarSQLSelect(Optional ByVal CdBico As Byte = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdBomba As Integer = 0, Optional ByVal NmProduto As String = "", Optional ByVal NoTipoControleResponsabilidade As Integer = 0, Optional ByVal IcBicoAtivo As Integer = -1) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.Cd_Agencia,")
        SQL.AppendLine("       Bico.Cd_AltPreco,")
        SQL.AppendLine("       Bico.Cd_Banco,")
        SQL.AppendLine("       Bico.Cd_Bomba,")
        SQL.AppendLine("       Bico.Cd_Caixa,")
        SQL.AppendLine("       Bico.Cd_Conta,")
        SQL.AppendLine("       Bico.Cd_Produto,")
        SQL.AppendLine("       Bico.Cd_SisTubulacao,")
        SQL.AppendLine("       Bico.Cd_Veiculo,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.De_Status,")
        SQL.AppendLine("       Bico.Ds_Bico,")
        SQL.AppendLine("       Bico.Ds_SequenciaLeituraEncerrante,")
        SQL.AppendLine("       Bico.Fl_AlterarPrecoAutomacao,")
        SQL.AppendLine("       Bico.Fl_AutorizarAbastecimento,")
        SQL.AppendLine("       Bico.Fl_BloquearBico,")
        SQL.AppendLine("       Bico.Hr_UltimaConferenciaEncerrante,")
        SQL.AppendLine("       Bico.Ic_BaixaAutomatica,")
        SQL.AppendLine("       Bico.Ic_BloqueadoPorFaltaDeCaixa,")
        SQL.AppendLine("       Bico.Ic_Sincronizado,")
        SQL.AppendLine("       Bico.Nm_ComputadorBaixaAutomatica,")
        SQL.AppendLine("       Bico.Nm_IdDocumento,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_ChecksumPAF,")
        SQL.AppendLine("       Bico.No_EncerranteInicial,")
        SQL.AppendLine("       Bico.No_Hodometro,")
        SQL.AppendLine("       Bico.No_Mangueira,")
        SQL.AppendLine("       Bico.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Bico.No_TipoControleResponsabilidade,")
        SQL.AppendLine("       Bico.No_TipoPagamento,")
        SQL.AppendLine("       Bico.No_TipoVencimento,")
        SQL.AppendLine("       Bico.No_UltEncerrante,")
        SQL.AppendLine("       Bico.No_UltEncerranteAutomacao,")
        SQL.AppendLine("       Bico.No_UltimoSequencialAutomacaoConferido,")
        SQL.AppendLine("       Bico.Qt_AbaMed,")
        SQL.AppendLine("       Bico.Qt_Diferenca,")
        SQL.AppendLine("       Bico.Qt_DiferencaEncerranteMecanico,")
        SQL.AppendLine("       Bico.Qt_Emitir,")
        SQL.AppendLine("       Bico.Qt_LitrosReinicioAutomacao,")
        SQL.AppendLine("       Bico.Qt_ReinicioAutomacao,")
        SQL.AppendLine("       Bico.Tx_Acrescimo,")
        SQL.AppendLine("       Bico.Tx_Desconto,")
        SQL.AppendLine("       Bico.Tx_DescontoAbastecimento,")
        SQL.AppendLine("       Bico.Vl_Abastecimento,")
        SQL.AppendLine("       Bico.Vl_Acrescimo,")
        SQL.AppendLine("       Bico.Vl_Desconto,")
        SQL.AppendLine("       Bico.Ic_Ativo,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        ' BINARY_CHECKSUM(*) is computed over all columns of the FROM clause, here both Bico and
        ' Produto, so a change to the product row changes the value as well as a change to the
        ' nozzle row. _obterNoCheckSumSQLSelect uses the same join, so its value can be compared
        ' with this column.
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        ' NoLock reads without taking shared locks, so the result can include changes that are not
        ' yet committed and does not wait on writers.
        SQL.AppendLine("FROM   Bico With (NoLock)")
        SQL.AppendLine("       INNER JOIN Produto  With (NoLock) On Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria ")
        SQL.AppendLine("                                        And Produto.Cd_Produto = Bico.Cd_Produto")

        ' Iniciado starts False and records whether "WHERE" has already been written. The first
        ' active filter writes WHERE and each later one writes "And", whatever combination of
        ' filters is given.
        Dim Iniciado As Boolean

        ' For a Byte, Nothing is 0, so this test is CdBico <> 0. Nozzle code 0 can therefore never
        ' be used as a filter.
        If Not CdBico = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_Bico=@CdBico")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        If Not CdBomba = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_Bomba= @CdBomba")
        End If

        ' The product filter uses LIKE with the bound value as given. No wildcards are added here,
        ' so a caller that wants partial matches must put % in the parameter value itself.
        If NmProduto <> String.Empty Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Produto.Nm_Produto Like @NmProduto")
        End If

        ' As with the codes above, 0 is read as "no filter", so a control type whose value is 0
        ' cannot be used to filter.
        If Not NoTipoControleResponsabilidade = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.No_TipoControleResponsabilidade = @NoTipoControleResponsabilidade")

        End If

        ' The sentinel here is -1 rather than 0 because 0 is a real value of Ic_Ativo. With -1 the
        ' query returns active and inactive nozzles alike, and with 0 or 1 it returns only that
        ' state.
        If Not IcBicoAtivo = -1 Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Ic_Ativo = @IcBicoAtivo")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Same column list, join and checksum as _consultarSQLSelect, limited to the nozzle code and
    ''' the user code. ByRef is used but the arguments are only read. Each one is added to WHERE
    ''' only when it is non-zero, so passing 0 for both returns every nozzle of every user.
    ''' </summary>
    Friend Shared Function _obterSQLSelect(ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.Cd_Agencia,")
        SQL.AppendLine("       Bico.Cd_AltPreco,")
        SQL.AppendLine("       Bico.Cd_Banco,")
        SQL.AppendLine("       Bico.Cd_Bomba,")
        SQL.AppendLine("       Bico.Cd_Caixa,")
        SQL.AppendLine("       Bico.Cd_Conta,")
        SQL.AppendLine("       Bico.Cd_Produto,")
        SQL.AppendLine("       Bico.Cd_SisTubulacao,")
        SQL.AppendLine("       Bico.Cd_Veiculo,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.De_Status,")
        SQL.AppendLine("       Bico.Ds_Bico,")
        SQL.AppendLine("       Bico.Ds_SequenciaLeituraEncerrante,")
        SQL.AppendLine("       Bico.Fl_AlterarPrecoAutomacao,")
        SQL.AppendLine("       Bico.Fl_AutorizarAbastecimento,")
        SQL.AppendLine("       Bico.Fl_BloquearBico,")
        SQL.AppendLine("       Bico.Hr_UltimaConferenciaEncerrante,")
        SQL.AppendLine("       Bico.Ic_BaixaAutomatica,")
        SQL.AppendLine("       Bico.Ic_BloqueadoPorFaltaDeCaixa,")
        SQL.AppendLine("       Bico.Ic_Sincronizado,")
        SQL.AppendLine("       Bico.Nm_ComputadorBaixaAutomatica,")
        SQL.AppendLine("       Bico.Nm_IdDocumento,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_ChecksumPAF,")
        SQL.AppendLine("       Bico.No_EncerranteInicial,")
        SQL.AppendLine("       Bico.No_Hodometro,")
        SQL.AppendLine("       Bico.No_Mangueira,")
        SQL.AppendLine("       Bico.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Bico.No_TipoControleResponsabilidade,")
        SQL.AppendLine("       Bico.No_TipoPagamento,")
        SQL.AppendLine("       Bico.No_TipoVencimento,")
        SQL.AppendLine("       Bico.No_UltEncerrante,")
        SQL.AppendLine("       Bico.No_UltEncerranteAutomacao,")
        SQL.AppendLine("       Bico.No_UltimoSequencialAutomacaoConferido,")
        SQL.AppendLine("       Bico.Qt_AbaMed,")
        SQL.AppendLine("       Bico.Qt_Diferenca,")
        SQL.AppendLine("       Bico.Qt_DiferencaEncerranteMecanico,")
        SQL.AppendLine("       Bico.Qt_Emitir,")
        SQL.AppendLine("       Bico.Qt_LitrosReinicioAutomacao,")
        SQL.AppendLine("       Bico.Qt_ReinicioAutomacao,")
        SQL.AppendLine("       Bico.Tx_Acrescimo,")
        SQL.AppendLine("       Bico.Tx_Desconto,")
        SQL.AppendLine("       Bico.Tx_DescontoAbastecimento,")
        SQL.AppendLine("       Bico.Vl_Abastecimento,")
        SQL.AppendLine("       Bico.Vl_Acrescimo,")
        SQL.AppendLine("       Bico.Vl_Desconto,")
        SQL.AppendLine("       Bico.Ic_Ativo,")
        SQL.AppendLine("       Produto.Nm_Produto,")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")
        SQL.AppendLine("FROM   Bico With (NoLock)")
        SQL.AppendLine("       INNER JOIN Produto  With (NoLock) On Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria ")
        SQL.AppendLine("                                        And Produto.Cd_Produto = Bico.Cd_Produto")

        ' Iniciado plays the same role as in _consultarSQLSelect. It only matters for ordering
        ' here because at most two conditions are added.
        Dim Iniciado As Boolean

        If Not CdBico = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_Bico=@CdBico")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return SQL.ToString

    End Function


    Friend Shared Function _consultarBicosSemCaixaQueNaoEstaoBloqueadoSQL(ByVal CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_Agencia,")
        SQL.AppendLine("       Bico.Cd_AltPreco,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Banco,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.Cd_Bomba,")
        SQL.AppendLine("       Bico.Cd_Caixa,")
        SQL.AppendLine("       Bico.Cd_Conta,")
        SQL.AppendLine("       Bico.Cd_Produto,")
        SQL.AppendLine("       Bico.Cd_SisTubulacao,")
        SQL.AppendLine("       Bico.Cd_Veiculo,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.De_Status,")
        SQL.AppendLine("       Bico.Ds_Bico,")
        SQL.AppendLine("       Bico.Ds_SequenciaLeituraEncerrante,")
        SQL.AppendLine("       Bico.Fl_AlterarPrecoAutomacao,")
        SQL.AppendLine("       Bico.Fl_AutorizarAbastecimento,")
        SQL.AppendLine("       Bico.Fl_BloquearBico,")
        SQL.AppendLine("       Bico.Hr_UltimaConferenciaEncerrante,")
        SQL.AppendLine("       Bico.Ic_BaixaAutomatica,")
        SQL.AppendLine("       Bico.Ic_BloqueadoPorFaltaDeCaixa,")
        SQL.AppendLine("       Bico.Ic_Sincronizado,")
        SQL.AppendLine("       Bico.Nm_ComputadorBaixaAutomatica,")
        SQL.AppendLine("       Bico.Nm_IdDocumento,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_ChecksumPAF,")
        SQL.AppendLine("       Bico.No_EncerranteInicial,")
        SQL.AppendLine("       Bico.No_Hodometro,")
        SQL.AppendLine("       Bico.No_Mangueira,")
        SQL.AppendLine("       Bico.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Bico.No_TipoControleResponsabilidade,")
        SQL.AppendLine("       Bico.No_TipoPagamento,")
        SQL.AppendLine("       Bico.No_TipoVencimento,")
        SQL.AppendLine("       Bico.No_UltEncerrante,")
        SQL.AppendLine("       Bico.No_UltEncerranteAutomacao,")
        SQL.AppendLine("       Bico.No_UltimoSequencialAutomacaoConferido,")
        SQL.AppendLine("       Bico.Qt_AbaMed,")
        SQL.AppendLine("       Bico.Qt_Diferenca,")
        SQL.AppendLine("       Bico.Qt_DiferencaEncerranteMecanico,")
        SQL.AppendLine("       Bico.Qt_Emitir,")
        SQL.AppendLine("       Bico.Qt_LitrosReinicioAutomacao,")
        SQL.AppendLine("       Bico.Qt_ReinicioAutomacao,")
        SQL.AppendLine("       Bico.Tx_Acrescimo,")
        SQL.AppendLine("       Bico.Tx_Desconto,")
        SQL.AppendLine("       Bico.Tx_DescontoAbastecimento,")
        SQL.AppendLine("       Bico.Vl_Abastecimento,")
        SQL.AppendLine("       Bico.Vl_Acrescimo,")
        SQL.AppendLine("       Bico.Vl_Desconto,")
        SQL.AppendLine("       Bico.Ic_Ativo")
        SQL.AppendLine("FROM   Bico With (NoLock)")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' A row whose De_Status is NULL fails "<> 'B'" because the comparison with NULL is
        ' unknown, so such nozzles are left out along with the 'B' ones.
        SQL.AppendLine("       And De_Status <> 'B'")
        SQL.AppendLine("       And Cd_Caixa Is NULL")
        ' The enumerator value is written into the text as an integer literal, so the statement
        ' follows whatever value Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno has when
        ' the program runs, with no parameter to bind.
        SQL.Append("           And No_TipoControleResponsabilidade =").Append(CInt(Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno))
        ' Append does not end the line, so this empty AppendLine closes the line that holds the
        ' literal before the next condition is added.
        SQL.AppendLine("")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")
        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns the full Bico columns for a nozzle and user code, with no Produto join and no
    ''' checksum. A caller can tell whether the row exists by whether any row comes back. As in
    ''' _obterSQLSelect, an argument of 0 drops its condition, and with both at 0 the query returns
    ''' the whole table.
    ''' </summary>
    Friend Shared Function _existeSQLSelect(ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_Agencia,")
        SQL.AppendLine("       Bico.Cd_AltPreco,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Banco,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.Cd_Bomba,")
        SQL.AppendLine("       Bico.Cd_Caixa,")
        SQL.AppendLine("       Bico.Cd_Conta,")
        SQL.AppendLine("       Bico.Cd_Produto,")
        SQL.AppendLine("       Bico.Cd_SisTubulacao,")
        SQL.AppendLine("       Bico.Cd_Veiculo,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.De_Status,")
        SQL.AppendLine("       Bico.Ds_Bico,")
        SQL.AppendLine("       Bico.Ds_SequenciaLeituraEncerrante,")
        SQL.AppendLine("       Bico.Fl_AlterarPrecoAutomacao,")
        SQL.AppendLine("       Bico.Fl_AutorizarAbastecimento,")
        SQL.AppendLine("       Bico.Fl_BloquearBico,")
        SQL.AppendLine("       Bico.Hr_UltimaConferenciaEncerrante,")
        SQL.AppendLine("       Bico.Ic_BaixaAutomatica,")
        SQL.AppendLine("       Bico.Ic_BloqueadoPorFaltaDeCaixa,")
        SQL.AppendLine("       Bico.Ic_Sincronizado,")
        SQL.AppendLine("       Bico.Nm_ComputadorBaixaAutomatica,")
        SQL.AppendLine("       Bico.Nm_IdDocumento,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_ChecksumPAF,")
        SQL.AppendLine("       Bico.No_EncerranteInicial,")
        SQL.AppendLine("       Bico.No_Hodometro,")
        SQL.AppendLine("       Bico.No_Mangueira,")
        SQL.AppendLine("       Bico.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Bico.No_TipoControleResponsabilidade,")
        SQL.AppendLine("       Bico.No_TipoPagamento,")
        SQL.AppendLine("       Bico.No_TipoVencimento,")
        SQL.AppendLine("       Bico.No_UltEncerrante,")
        SQL.AppendLine("       Bico.No_UltEncerranteAutomacao,")
        SQL.AppendLine("       Bico.No_UltimoSequencialAutomacaoConferido,")
        SQL.AppendLine("       Bico.Qt_AbaMed,")
        SQL.AppendLine("       Bico.Qt_Diferenca,")
        SQL.AppendLine("       Bico.Qt_DiferencaEncerranteMecanico,")
        SQL.AppendLine("       Bico.Qt_Emitir,")
        SQL.AppendLine("       Bico.Qt_LitrosReinicioAutomacao,")
        SQL.AppendLine("       Bico.Qt_ReinicioAutomacao,")
        SQL.AppendLine("       Bico.Tx_Acrescimo,")
        SQL.AppendLine("       Bico.Tx_Desconto,")
        SQL.AppendLine("       Bico.Tx_DescontoAbastecimento,")
        SQL.AppendLine("       Bico.Vl_Abastecimento,")
        SQL.AppendLine("       Bico.Vl_Acrescimo,")
        SQL.AppendLine("       Bico.Vl_Desconto,")
        SQL.AppendLine("       Bico.Ic_Ativo")
        SQL.AppendLine("FROM   Bico With (NoLock)")

        Dim Iniciado As Boolean

        If Not CdBico = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_Bico=@CdBico")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Returns only BINARY_CHECKSUM(*) over the same Bico-Produto join as _consultarSQLSelect and
    ''' _obterSQLSelect, so the value is built from the same columns. It can be compared with a
    ''' No_CheckSum read earlier to see whether either row changed in the meantime. The WHERE rules
    ''' are the same: 0 drops a condition.
    ''' </summary>
    Friend Shared Function _obterNoCheckSumSQLSelect(ByRef CdBico As Byte, ByRef CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       BINARY_CHECKSUM(*) As No_CheckSum")

        SQL.AppendLine("FROM   Bico With (NoLock)")
        SQL.AppendLine("       INNER JOIN Produto With (NoLock) ON Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria ")
        SQL.AppendLine("                                       AND Produto.Cd_Produto = Bico.Cd_Produto")

        Dim Iniciado As Boolean

        If Not CdBico = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_Bico=@CdBico")

        End If

        If Not CdPessoaUsuaria = Nothing Then

            If Not Iniciado Then

                SQL.AppendLine("WHERE    ")

                Iniciado = True

            Else

                SQL.AppendLine("         And ")

            End If

            SQL.AppendLine("Bico.Cd_PessoaUsuaria=@CdPessoaUsuaria")

        End If

        Return SQL.ToString

    End Function


    Friend Shared Function _consultarSQLInsert() As String

        Dim SQL As New System.Text.StringBuilder


        SQL.AppendLine("INSERT INTO Bico")
        SQL.AppendLine("           (Cd_Agencia")
        SQL.AppendLine("           ,Cd_AltPreco")
        SQL.AppendLine("           ,Cd_AutomacaoBomba")
        SQL.AppendLine("           ,Cd_Banco")
        SQL.AppendLine("           ,Cd_Bico")
        SQL.AppendLine("           ,Cd_Bomba")
        SQL.AppendLine("           ,Cd_Caixa")
        SQL.AppendLine("           ,Cd_Conta")
        SQL.AppendLine("           ,Cd_PessoaUsuaria")
        SQL.AppendLine("           ,Cd_Produto")
        SQL.AppendLine("           ,Cd_SisTubulacao")
        SQL.AppendLine("           ,Cd_Veiculo")
        SQL.AppendLine("           ,De_EnderecoLogicoBico")
        SQL.AppendLine("           ,De_Status")
        SQL.AppendLine("           ,Ds_Bico")
        SQL.AppendLine("           ,Ds_SequenciaLeituraEncerrante")
        SQL.AppendLine("           ,Fl_AlterarPrecoAutomacao")
        SQL.AppendLine("           ,Fl_AutorizarAbastecimento")
        SQL.AppendLine("           ,Fl_BloquearBico")
        SQL.AppendLine("           ,Hr_UltimaConferenciaEncerrante")
        SQL.AppendLine("           ,Ic_BaixaAutomatica")
        SQL.AppendLine("           ,Ic_BloqueadoPorFaltaDeCaixa")
        SQL.AppendLine("           ,Ic_Sincronizado")
        SQL.AppendLine("           ,Nm_ComputadorBaixaAutomatica")
        SQL.AppendLine("           ,Nm_IdDocumento")
        SQL.AppendLine("           ,No_Bomba")
        SQL.AppendLine("           ,No_ChecksumPAF")
        SQL.AppendLine("           ,No_EncerranteInicial")
        SQL.AppendLine("           ,No_Hodometro")
        SQL.AppendLine("           ,No_Mangueira")
        SQL.AppendLine("           ,No_SequenciaDeEncerrante")
        SQL.AppendLine("           ,No_TipoControleResponsabilidade")
        SQL.AppendLine("           ,No_TipoPagamento")
        SQL.AppendLine("           ,No_TipoVencimento")
        SQL.AppendLine("           ,No_UltEncerrante")
        SQL.AppendLine("           ,No_UltEncerranteAutomacao")
        SQL.AppendLine("           ,No_UltimoSequencialAutomacaoConferido")
        SQL.AppendLine("           ,Qt_AbaMed")
        SQL.AppendLine("           ,Qt_Diferenca")
        SQL.AppendLine("           ,Qt_DiferencaEncerranteMecanico")
        SQL.AppendLine("           ,Qt_Emitir")
        SQL.AppendLine("           ,Qt_LitrosReinicioAutomacao")
        SQL.AppendLine("           ,Qt_ReinicioAutomacao")
        SQL.AppendLine("           ,Tx_Acrescimo")
        SQL.AppendLine("           ,Tx_Desconto")
        SQL.AppendLine("           ,Tx_DescontoAbastecimento")
        SQL.AppendLine("           ,Vl_Abastecimento")
        SQL.AppendLine("           ,Vl_Acrescimo")
        SQL.AppendLine("           ,Vl_Desconto")
        SQL.AppendLine("           ,Ic_Ativo)")
        SQL.AppendLine("VALUES")
        ' These placeholders use the underscore style of the column names, unlike the @CdBico
        ' style of the filtered selects. A caller that reuses a parameter set from one of those
        ' selects must rename the parameters.
        SQL.AppendLine("           (@Cd_Agencia")
        SQL.AppendLine("           ,@Cd_AltPreco")
        SQL.AppendLine("           ,@Cd_AutomacaoBomba")
        SQL.AppendLine("           ,@Cd_Banco")
        SQL.AppendLine("           ,@Cd_Bico")
        SQL.AppendLine("           ,@Cd_Bomba")
        SQL.AppendLine("           ,@Cd_Caixa")
        SQL.AppendLine("           ,@Cd_Conta")
        SQL.AppendLine("           ,@Cd_PessoaUsuaria")
        SQL.AppendLine("           ,@Cd_Produto")
        SQL.AppendLine("           ,@Cd_SisTubulacao")
        SQL.AppendLine("           ,@Cd_Veiculo")
        SQL.AppendLine("           ,@De_EnderecoLogicoBico")
        SQL.AppendLine("           ,@De_Status")
        SQL.AppendLine("           ,@Ds_Bico")
        SQL.AppendLine("           ,@Ds_SequenciaLeituraEncerrante")
        SQL.AppendLine("           ,@Fl_AlterarPrecoAutomacao")
        SQL.AppendLine("           ,@Fl_AutorizarAbastecimento")
        SQL.AppendLine("           ,@Fl_BloquearBico")
        SQL.AppendLine("           ,@Hr_UltimaConferenciaEncerrante")
        SQL.AppendLine("           ,@Ic_BaixaAutomatica")
        SQL.AppendLine("           ,@Ic_BloqueadoPorFaltaDeCaixa")
        SQL.AppendLine("           ,@Ic_Sincronizado")
        SQL.AppendLine("           ,@Nm_ComputadorBaixaAutomatica")
        SQL.AppendLine("           ,@Nm_IdDocumento")
        SQL.AppendLine("           ,@No_Bomba")
        SQL.AppendLine("           ,@No_ChecksumPAF")
        SQL.AppendLine("           ,@No_EncerranteInicial")
        SQL.AppendLine("           ,@No_Hodometro")
        SQL.AppendLine("           ,@No_Mangueira")
        SQL.AppendLine("           ,@No_SequenciaDeEncerrante")
        SQL.AppendLine("           ,@No_TipoControleResponsabilidade")
        SQL.AppendLine("           ,@No_TipoPagamento")
        SQL.AppendLine("           ,@No_TipoVencimento")
        SQL.AppendLine("           ,@No_UltEncerrante")
        SQL.AppendLine("           ,@No_UltEncerranteAutomacao")
        SQL.AppendLine("           ,@No_UltimoSequencialAutomacaoConferido")
        SQL.AppendLine("           ,@Qt_AbaMed")
        SQL.AppendLine("           ,@Qt_Diferenca")
        SQL.AppendLine("           ,@Qt_DiferencaEncerranteMecanico")
        SQL.AppendLine("           ,@Qt_Emitir")
        SQL.AppendLine("           ,@Qt_LitrosReinicioAutomacao")
        SQL.AppendLine("           ,@Qt_ReinicioAutomacao")
        SQL.AppendLine("           ,@Tx_Acrescimo")
        SQL.AppendLine("           ,@Tx_Desconto")
        SQL.AppendLine("           ,@Tx_DescontoAbastecimento")
        SQL.AppendLine("           ,@Vl_Abastecimento")
        SQL.AppendLine("           ,@Vl_Acrescimo")
        SQL.AppendLine("           ,@Vl_Desconto")
        SQL.AppendLine("           ,@Ic_Ativo)")

        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Rewrites every Bico column except the two key columns, Cd_Bico and Cd_PessoaUsuaria, which
    ''' only appear in the WHERE. The caller therefore has to bind all the other columns, including
    ''' those it does not mean to change, or the current values are overwritten.
    ''' </summary>
    Friend Shared Function _consultarSQLUpdate() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Bico")
        SQL.AppendLine("SET    Cd_Agencia = @Cd_Agencia")
        SQL.AppendLine("      ,Cd_AltPreco = @Cd_AltPreco")
        SQL.AppendLine("      ,Cd_AutomacaoBomba = @Cd_AutomacaoBomba")
        SQL.AppendLine("      ,Cd_Banco = @Cd_Banco")
        SQL.AppendLine("      ,Cd_Bomba = @Cd_Bomba")
        SQL.AppendLine("      ,Cd_Caixa = @Cd_Caixa")
        SQL.AppendLine("      ,Cd_Conta = @Cd_Conta")
        SQL.AppendLine("      ,Cd_Produto = @Cd_Produto")
        SQL.AppendLine("      ,Cd_SisTubulacao = @Cd_SisTubulacao")
        SQL.AppendLine("      ,Cd_Veiculo = @Cd_Veiculo")
        SQL.AppendLine("      ,De_EnderecoLogicoBico = @De_EnderecoLogicoBico")
        SQL.AppendLine("      ,De_Status = @De_Status")
        SQL.AppendLine("      ,Ds_Bico = @Ds_Bico")
        SQL.AppendLine("      ,Ds_SequenciaLeituraEncerrante = @Ds_SequenciaLeituraEncerrante")
        SQL.AppendLine("      ,Fl_AlterarPrecoAutomacao = @Fl_AlterarPrecoAutomacao")
        SQL.AppendLine("      ,Fl_AutorizarAbastecimento = @Fl_AutorizarAbastecimento")
        SQL.AppendLine("      ,Fl_BloquearBico = @Fl_BloquearBico")
        SQL.AppendLine("      ,Hr_UltimaConferenciaEncerrante = @Hr_UltimaConferenciaEncerrante")
        SQL.AppendLine("      ,Ic_BaixaAutomatica = @Ic_BaixaAutomatica")
        SQL.AppendLine("      ,Ic_BloqueadoPorFaltaDeCaixa = @Ic_BloqueadoPorFaltaDeCaixa")
        SQL.AppendLine("      ,Ic_Sincronizado = @Ic_Sincronizado")
        SQL.AppendLine("      ,Nm_ComputadorBaixaAutomatica = @Nm_ComputadorBaixaAutomatica")
        SQL.AppendLine("      ,Nm_IdDocumento = @Nm_IdDocumento")
        SQL.AppendLine("      ,No_Bomba = @No_Bomba")
        SQL.AppendLine("      ,No_ChecksumPAF = @No_ChecksumPAF")
        SQL.AppendLine("      ,No_EncerranteInicial = @No_EncerranteInicial")
        SQL.AppendLine("      ,No_Hodometro = @No_Hodometro")
        SQL.AppendLine("      ,No_Mangueira = @No_Mangueira")
        SQL.AppendLine("      ,No_SequenciaDeEncerrante = @No_SequenciaDeEncerrante")
        SQL.AppendLine("      ,No_TipoControleResponsabilidade = @No_TipoControleResponsabilidade")
        SQL.AppendLine("      ,No_TipoPagamento = @No_TipoPagamento")
        SQL.AppendLine("      ,No_TipoVencimento = @No_TipoVencimento")
        SQL.AppendLine("      ,No_UltEncerrante = @No_UltEncerrante")
        SQL.AppendLine("      ,No_UltEncerranteAutomacao = @No_UltEncerranteAutomacao")
        SQL.AppendLine("      ,No_UltimoSequencialAutomacaoConferido = @No_UltimoSequencialAutomacaoConferido")
        SQL.AppendLine("      ,Qt_AbaMed = @Qt_AbaMed")
        SQL.AppendLine("      ,Qt_Diferenca = @Qt_Diferenca")
        SQL.AppendLine("      ,Qt_DiferencaEncerranteMecanico = @Qt_DiferencaEncerranteMecanico")
        SQL.AppendLine("      ,Qt_Emitir = @Qt_Emitir")
        SQL.AppendLine("      ,Qt_LitrosReinicioAutomacao = @Qt_LitrosReinicioAutomacao")
        SQL.AppendLine("      ,Qt_ReinicioAutomacao = @Qt_ReinicioAutomacao")
        SQL.AppendLine("      ,Tx_Acrescimo = @Tx_Acrescimo")
        SQL.AppendLine("      ,Tx_Desconto = @Tx_Desconto")
        SQL.AppendLine("      ,Tx_DescontoAbastecimento = @Tx_DescontoAbastecimento")
        SQL.AppendLine("      ,Vl_Abastecimento = @Vl_Abastecimento")
        SQL.AppendLine("      ,Vl_Acrescimo = @Vl_Acrescimo")
        SQL.AppendLine("      ,Vl_Desconto = @Vl_Desconto")
        SQL.AppendLine("      ,Ic_Ativo = @Ic_Ativo")
        ' The key is the pair of nozzle code and user code. This statement has no Ic_Ativo
        ' condition, so inactive nozzles are updated too.
        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Deletes one nozzle by the same two-column key as the update, with underscore-style
    ''' placeholders and no active-state check.
    ''' </summary>
    Friend Shared Function _consultarSQLDelete() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("DELETE ")
        SQL.AppendLine("FROM   Bico")
        SQL.AppendLine("WHERE  Cd_Bico = @Cd_Bico")
        SQL.AppendLine("       And Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        Return SQL.ToString
    End Function


    ''' <summary>
    ''' Updates only the nine columns tied to releasing a nozzle (cash register, vehicle, payment
    ''' and due types, automatic write-off, value, discount rate, authorisation flag, odometer),
    ''' leaving every other column as it is. The Ic_Ativo = 1 condition makes the statement affect 0
    ''' rows for an inactive nozzle, and the caller can see that in the affected-row count.
    ''' </summary>
    Friend Shared Function ObterUPADATELiberacaoBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UpDate Bico")
        SQL.AppendLine("Set    Cd_Caixa =@Cd_Caixa")
        SQL.AppendLine("      ,Cd_Veiculo =@Cd_Veiculo")
        SQL.AppendLine("      ,No_TipoPagamento =@No_TipoPagamento")
        SQL.AppendLine("      ,No_TipoVencimento =@No_TipoVencimento")
        SQL.AppendLine("      ,Ic_BaixaAutomatica =@Ic_BaixaAutomatica")
        SQL.AppendLine("      ,Vl_Abastecimento =@Vl_Abastecimento")
        SQL.AppendLine("      ,Tx_DescontoAbastecimento =@Tx_DescontoAbastecimento")
        SQL.AppendLine("      ,Fl_AutorizarAbastecimento =@Fl_AutorizarAbastecimento")
        SQL.AppendLine("      ,No_Hodometro =@No_Hodometro")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Sets De_Status on every active nozzle of the user whose pump number matches, so a single
    ''' call can update several rows, one per hose on that pump.
    ''' </summary>
    Friend Shared Function ObterUpdateStatusNumeroBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("SET    De_Status = @De_Status")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        ' The column compared is No_Bomba, while the placeholder is named @No_Bico, so the caller
        ' binds the pump number under that name.
        SQL.AppendLine("       And No_Bomba = @No_Bico")
        SQL.AppendLine("       And Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Same as ObterUpdateStatusNumeroBicoSQL but also narrowed by hose number, so at most the
    ''' active rows with that pump and hose combination change.
    ''' </summary>
    Friend Shared Function ObterUpdateStatusNumeroBicoEMangueiraSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("SET    De_Status = @De_Status")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And No_Bomba = @No_Bico")
        SQL.AppendLine("       And No_Mangueira = @No_Mangueira")
        SQL.AppendLine("       And Ic_Ativo = 1")
        Return SQL.ToString
    End Function
    ''' <summary>
    ''' Sets De_Status on the active nozzles whose logical address matches, an alternative key to
    ''' the pump and hose pair.
    ''' </summary>
    Friend Shared Function ObterUpdateStatusDoBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("SET    De_Status = @De_Status")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And De_EnderecoLogicoBico = @De_EnderecoLogicoBico")
        SQL.AppendLine("       And Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Runs as one script despite the Obter prefix. It takes the two latest fills of one nozzle
    ''' within one closing-reading sequence, works out the start reading, the end reading and the
    ''' litres sold across them, and rewrites this nozzle and sequence's row in
    ''' BicosComQuebraContinuidadeEncerrantes, adding it only when the readings do not add up. No
    ''' result set is returned.
    ''' </summary>
    Friend Shared Function ObterUpdateVerificarBicosComQuebraContinuidadeEncerranteSQL() As String
        Dim SQL As New System.Text.StringBuilder

        ' TOP 2 with ORDER BY Dt_Termino Desc keeps the two most recent fills. Fills whose origin
        ' equals the Piloto enumerator value are excluded before that choice, so they can neither
        ' be picked nor count toward the pair.
        SQL.AppendLine("SELECT TOP 2")
        SQL.AppendLine("       Abastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Abastecimento.Dt_Termino,")
        SQL.AppendLine("       Abastecimento.Cd_Bico,")
        SQL.AppendLine("       Abastecimento.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Abastecimento.Qt_Litros,")
        SQL.AppendLine("       Abastecimento.No_EncerranteFechamento")
        SQL.AppendLine("INTO   #UltimosAbaetecimento")
        SQL.AppendLine("FROM   Abastecimento")
        SQL.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Abastecimento.Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And Abastecimento.No_SequenciaDeEncerrante =@No_SequenciaDeEncerrante")
        SQL.AppendLine("       And Abastecimento.Tp_OrigemRegistro <> ").Append(CInt(Enumerador.TpOrigemRegistro.Piloto))
        SQL.AppendLine("ORDER BY Abastecimento.Dt_Termino Desc")
        SQL.AppendLine("SELECT  #UltimosAbaetecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("        #UltimosAbaetecimento.Cd_Bico,")
        SQL.AppendLine("        #UltimosAbaetecimento.No_SequenciaDeEncerrante,")
        ' The start reading is the earlier fill's closing reading minus its litres, which is the
        ' reading before that fill began. The end reading is the later fill's closing reading.
        SQL.AppendLine("        (SELECT TOP 1")
        SQL.AppendLine("                No_EncerranteFechamento - Qt_Litros")
        SQL.AppendLine("         FROM   #UltimosAbaetecimento")
        SQL.AppendLine("         ORDER BY Dt_Termino) As No_EncerranteInicial,")
        SQL.AppendLine("        (SELECT TOP 1")
        SQL.AppendLine("                No_EncerranteFechamento")
        SQL.AppendLine("         FROM   #UltimosAbaetecimento")
        SQL.AppendLine("         ORDER BY Dt_Termino Desc) As No_EncerranteFinal,")
        ' Qt_Venda adds up the litres of the one or two rows. With only one fill the start reading
        ' is closing minus litres, the end reading is closing, and the sum is litres, so the
        ' difference is 0 and no row is inserted.
        SQL.AppendLine("       (SELECT  Sum(Qt_Litros)")
        SQL.AppendLine("        FROM    #UltimosAbaetecimento) As Qt_Venda")
        ' Every row of #UltimosAbaetecimento has the same user, nozzle and sequence because the
        ' WHERE fixed all three, so the GROUP BY yields at most one row in #Resultado.
        SQL.AppendLine("INTO    #Resultado")
        SQL.AppendLine("FROM    #UltimosAbaetecimento")
        SQL.AppendLine("GROUP BY #UltimosAbaetecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("         #UltimosAbaetecimento.Cd_Bico,")
        SQL.AppendLine("         #UltimosAbaetecimento.No_SequenciaDeEncerrante")
        ' Deleting first lets the INSERT below act as a replace. A pair that now adds up leaves no
        ' row behind, and a repeated run never stacks duplicates for this key.
        SQL.AppendLine("DELETE")
        SQL.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And No_SequenciaDeEncerrante = @No_SequenciaDeEncerrante")
        SQL.AppendLine("INSERT INTO BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("SELECT #Resultado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       #Resultado.Cd_Bico,")
        SQL.AppendLine("       #Resultado.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       #Resultado.No_EncerranteInicial,")
        SQL.AppendLine("       #Resultado.No_EncerranteFinal,")
        SQL.AppendLine("       #Resultado.Qt_Venda,")
        SQL.AppendLine("       0,")
        SQL.AppendLine("       0")
        SQL.AppendLine("FROM   #Resultado")
        ' Worked example: earlier fill closed at 1000.000 after 20.000 litres, so start = 980.000;
        ' later fill closed at 1030.000 after 25.000 litres; sale = 45.000 and 1030.000 - 980.000
        ' - 45.000 = 5.000, which is above 0.050, so the row is inserted. Had the later fill
        ' closed at 1025.000 the difference would be 0.000 and nothing would be inserted.
        SQL.AppendLine("WHERE  Abs(#Resultado.No_EncerranteFinal - #Resultado.No_EncerranteInicial - #Resultado.Qt_Venda) > 0.050")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Same script as ObterUpdateVerificarBicosComQuebraContinuidadeEncerranteSQL, with a final
    ''' SELECT added that reports whether a break was found. The DELETE and INSERT still run, so
    ''' calling it changes BicosComQuebraContinuidadeEncerrantes as well as returning the answer.
    ''' </summary>
    Friend Shared Function VerificarBicosComDiscontinuidadeEncerrantesAntesDaInclusaoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT TOP 2")
        SQL.AppendLine("       Abastecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Abastecimento.Dt_Termino,")
        SQL.AppendLine("       Abastecimento.Cd_Bico,")
        SQL.AppendLine("       Abastecimento.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       Abastecimento.Qt_Litros,")
        SQL.AppendLine("       Abastecimento.No_EncerranteFechamento")
        SQL.AppendLine("INTO   #UltimosAbaetecimento")
        SQL.AppendLine("FROM   Abastecimento")
        SQL.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Abastecimento.Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And Abastecimento.No_SequenciaDeEncerrante =@No_SequenciaDeEncerrante")
        SQL.AppendLine("       And Abastecimento.Tp_OrigemRegistro <> ").Append(CInt(Enumerador.TpOrigemRegistro.Piloto))
        SQL.AppendLine("ORDER BY Abastecimento.Dt_Termino Desc")
        SQL.AppendLine("SELECT  #UltimosAbaetecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("        #UltimosAbaetecimento.Cd_Bico,")
        SQL.AppendLine("        #UltimosAbaetecimento.No_SequenciaDeEncerrante,")
        SQL.AppendLine("        (SELECT TOP 1")
        SQL.AppendLine("                No_EncerranteFechamento - Qt_Litros")
        SQL.AppendLine("         FROM   #UltimosAbaetecimento")
        SQL.AppendLine("         ORDER BY Dt_Termino) As No_EncerranteInicial,")
        SQL.AppendLine("        (SELECT TOP 1")
        SQL.AppendLine("                No_EncerranteFechamento")
        SQL.AppendLine("         FROM   #UltimosAbaetecimento")
        SQL.AppendLine("         ORDER BY Dt_Termino Desc) As No_EncerranteFinal,")
        SQL.AppendLine("       (SELECT  Sum(Qt_Litros)")
        SQL.AppendLine("        FROM    #UltimosAbaetecimento) As Qt_Venda")
        SQL.AppendLine("INTO    #Resultado")
        SQL.AppendLine("FROM    #UltimosAbaetecimento")
        SQL.AppendLine("GROUP BY #UltimosAbaetecimento.Cd_PessoaUsuaria,")
        SQL.AppendLine("         #UltimosAbaetecimento.Cd_Bico,")
        SQL.AppendLine("         #UltimosAbaetecimento.No_SequenciaDeEncerrante")
        SQL.AppendLine("DELETE")
        SQL.AppendLine("FROM   BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And No_SequenciaDeEncerrante = @No_SequenciaDeEncerrante")
        SQL.AppendLine("INSERT INTO BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("SELECT #Resultado.Cd_PessoaUsuaria,")
        SQL.AppendLine("       #Resultado.Cd_Bico,")
        SQL.AppendLine("       #Resultado.No_SequenciaDeEncerrante,")
        SQL.AppendLine("       #Resultado.No_EncerranteInicial,")
        SQL.AppendLine("       #Resultado.No_EncerranteFinal,")
        SQL.AppendLine("       #Resultado.Qt_Venda,")
        SQL.AppendLine("       0,")
        SQL.AppendLine("       0")
        SQL.AppendLine("FROM   #Resultado")
        SQL.AppendLine("WHERE  Abs(#Resultado.No_EncerranteFinal - #Resultado.No_EncerranteInicial - #Resultado.Qt_Venda) > 0.050")
        ' This is the only statement in the script that returns rows (SELECT INTO, DELETE and
        ' INSERT return none), so a scalar read gets this count. Because #Resultado has at most
        ' one row, the count is 0 or 1 and uses the same 0.050 test as the INSERT.
        SQL.AppendLine("SELECT ")
        SQL.AppendLine("       Count(#Resultado.Cd_Bico)")
        SQL.AppendLine("FROM   #Resultado")
        SQL.AppendLine("WHERE  Abs(#Resultado.No_EncerranteFinal - #Resultado.No_EncerranteInicial - #Resultado.Qt_Venda) > 0.050")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Returns price level 2 when any of the nozzle's four price adjustments (percentage or fixed,
    ''' increase or discount) is non-zero, otherwise 1. For example, Tx_Desconto = 1.5 with the
    ''' other three at 0 gives 2. The inner join means a nozzle without a matching Produto row, or
    ''' an inactive nozzle, returns no row at all.
    ''' </summary>
    Friend Shared Function ObterSelectNivelDePrecoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   ")
        SQL.AppendLine("         Case When Bico.Tx_Acrescimo <> 0 OR Bico.Tx_Desconto <> 0 OR Bico.Vl_Acrescimo <> 0 OR Bico.Vl_Desconto <> 0 Then 2")
        SQL.AppendLine("              Else 1")
        SQL.AppendLine("         End As No_NivelPreco")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         INNER JOIN Produto On Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Produto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("         And Bico.Cd_Bico = @Cd_Bico")
        SQL.AppendLine("         And Bico.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Works out the nozzle's selling price from the product's base price and the nozzle's
    ''' adjustments. The join to PrecoProduto is by user and product only, so one row comes back for
    ''' each PrecoProduto row of that product, and none if the nozzle is inactive.
    ''' </summary>
    Friend Shared Function ObterSelectAlteracaoPreco() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   ")
        ' The percentage parts are each rounded to 3 decimals before they are added; the fixed
        ' amounts are not rounded. Example: Vl_Preco 5.899 with Tx_Acrescimo 2 gives 0.11798,
        ' rounded to 0.118; with Tx_Desconto 0, Vl_Acrescimo 0 and Vl_Desconto 0.010 the result is
        ' 5.899 + 0.118 - 0 + 0 - 0.010 = 6.007.
        SQL.AppendLine("         PrecoProduto.Vl_Preco + Round(PrecoProduto.Vl_Preco * Bico.Tx_Acrescimo / 100,3) - Round(PrecoProduto.Vl_Preco * Bico.Tx_Desconto / 100,3) + Bico.Vl_Acrescimo - Bico.Vl_Desconto As Vl_Preco")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         INNER JOIN PrecoProduto On PrecoProduto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And PrecoProduto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("         And Bico.Cd_Bico = @Cd_Bico")
        SQL.AppendLine("         And Bico.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Finds the code of the active nozzle at a logical address within one user.
    ''' </summary>
    Friend Shared Function ObterSelectBicoPorEnderecoLogicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        ' IsNull only acts on a row that is returned. When no active nozzle has the address the
        ' result set is empty rather than a row with 0, so callers must handle both.
        SQL.AppendLine("Select  IsNull(Cd_Bico,0) As Cd_Bico")
        SQL.AppendLine("From    Bico")
        SQL.AppendLine("WHERE   Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("        And Bico.De_EnderecoLogicoBico = @De_EnderecoLogicoBico")
        SQL.AppendLine("        And Bico.Ic_Ativo = 1")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Finds the active nozzle code for a pump and hose pair. As with the logical-address lookup,
    ''' no match returns no row rather than 0.
    ''' </summary>
    Friend Shared Function ObterSelectBicoPorBombaEMangueiraSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select  IsNull(Cd_Bico,0) As Cd_Bico")
        SQL.AppendLine("From    Bico")
        SQL.AppendLine("WHERE   Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("        And Bico.No_Bomba = @No_Bomba")
        SQL.AppendLine("        And Bico.No_Mangueira = @No_Mangueira")
        SQL.AppendLine("        And Bico.Ic_Ativo = 1")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' The reverse of ObterSelectBicoPorEnderecoLogicoSQL: gives the logical address for a pump and
    ''' hose pair of an active nozzle.
    ''' </summary>
    Friend Shared Function ObterSelectEnderecoLogicoPorBombaEMangueiraSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select De_EnderecoLogicoBico")
        SQL.AppendLine("From   Bico")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Bico.No_Bomba = @No_Bomba")
        SQL.AppendLine("       And Bico.No_Mangueira = @No_Mangueira")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Max over an aggregate with no GROUP BY always returns exactly one row; when the nozzle has
    ''' no fill, Dt_Termino in that row is NULL. No Ic_Ativo condition applies, so inactive nozzles
    ''' are answered too.
    ''' </summary>
    Friend Shared Function ObterDataDoUltimoAbastecimentoDoBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select Max(Dt_Termino) As Dt_Termino ")
        SQL.AppendLine("From   Abastecimento")
        SQL.AppendLine("WHERE  Abastecimento.Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Abastecimento.Cd_Bico = @Cd_Bico")

        Return SQL.ToString


    End Function


    ''' <summary>
    ''' Returns the lowest tank number on the same piping system as the nozzle.
    ''' </summary>
    Friend Shared Function ObterSelectTanqueDoBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        ' The aggregate with no GROUP BY always yields one row. MIN is NULL when nothing joins,
        ' whether there is no tank or the nozzle is inactive, and IsNull turns that into 0, so a
        ' caller always reads a number.
        SQL.AppendLine("Select IsNull(MIN(Tanque.No_Tanque),0) As No_Tanque")
        SQL.AppendLine("From   Bico")
        SQL.AppendLine("       INNER JOIN Tanque On Tanque.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Tanque.Cd_SisTubulacao = Bico.Cd_SisTubulacao")
        SQL.AppendLine("Where  Bico.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And Bico.Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")

        Return SQL.ToString


    End Function
    ''' <summary>
    ''' Counts the stored breaks for one nozzle and sequence. A non-zero result means one of the
    ''' continuity scripts inserted a row for that key and no later run removed it.
    ''' </summary>
    Friend Shared Function ObterSelectExisteQuebraContinuidadeEncerranteSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select Count(*)")
        SQL.AppendLine("From   BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("Where  BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria =@Cd_PessoaUsuaria")
        SQL.AppendLine("       And BicosComQuebraContinuidadeEncerrantes.Cd_Bico =@Cd_Bico")
        SQL.AppendLine("       And BicosComQuebraContinuidadeEncerrantes.No_SequenciaDeEncerrante =@No_SequenciaDeEncerrante")

        Return SQL.ToString


    End Function
    ''' <summary>
    ''' Despite the select prefix, this is an UPDATE. It stores in No_CheckSumPAF a BINARY_CHECKSUM
    ''' built from a fixed string and five of the nozzle's columns. It must run after any change to
    ''' those columns, or _selectValidarCheckSumDeRegistroPAFSQL will report a difference.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Bico")
        ' The constant and the column list (Cd_Bico, Cd_Bomba, Cd_PessoaUsuaria, Cd_Produto,
        ' Cd_SisTubulacao, in this order) must match the expression in
        ' _selectValidarCheckSumDeRegistroPAFSQL exactly. A change to the list, its order or the
        ' constant in one method alone makes every validation differ.
        SQL.AppendLine("Set    No_CheckSumPAF = BINARY_CHECKSUM('na67ca',Cd_Bico,Cd_Bomba,Cd_PessoaUsuaria,Cd_Produto,Cd_SisTubulacao)")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico = @Cd_Bico")


        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Stores in CheckSumTabela, on the row whose Nm_Tabela is 'Bico', the number of Bico rows that
    ''' have a non-NULL Cd_Bomba, across all users. If that row does not exist, the UPDATE changes
    ''' nothing.
    ''' </summary>
    Friend Shared Function _selectUpDateCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE CheckSumTabela")
        ' Count(Cd_Bomba) skips NULLs, so rows without a pump code are not counted. No
        ' Cd_PessoaUsuaria or Ic_Ativo filter is applied, so every row in the table counts.
        SQL.AppendLine("SET    No_CheckSum = (SELECT IsNull(Count(Cd_Bomba),0)")
        SQL.AppendLine("FROM Bico)")
        SQL.AppendLine("WHERE  Nm_Tabela = 'Bico'")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Compares the live count from _selectUpDateCheckSumDeTabelaPAFSQL's expression with the
    ''' stored value and returns the difference. A value of 0 means no row has been added or removed
    ''' since the last update.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeTabelaPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Example: 12 was stored, then one nozzle with a pump code was inserted without rerunning
        ' the update, so 13 - 12 = 1. If CheckSumTabela has no 'Bico' row, the subquery yields
        ' NULL, IsNull makes it 0, and the result equals the full count.
        SQL.AppendLine("SELECT ABS(IsNull(Count(Cd_Bomba),0)) - ABS(IsNull((SELECT CheckSumTabela.No_CheckSum")
        SQL.AppendLine("                                                    FROM   CheckSumTabela")
        SQL.AppendLine("                                                    WHERE  CheckSumTabela.Nm_Tabela = 'Bico'),0)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM Bico")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Recomputes the per-row checksum written by _selectUpDateCheckSumDeRegistroPAFSQL and
    ''' subtracts it from the stored value, for one nozzle.
    ''' </summary>
    Friend Shared Function _selectValidarCheckSumDeRegistroPAFSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' The result is 0 when the stored and recomputed values have the same magnitude, since ABS
        ' is applied to both. A NULL stored value counts as 0, so a row whose checksum was never
        ' written gives minus the magnitude of the live checksum, which is non-zero unless that
        ' checksum is itself 0. No row comes back when the nozzle does not exist.
        SQL.AppendLine("SELECT ABS(IsNULL(No_ChecksumPAF,0)) - ABS(BINARY_CHECKSUM('na67ca',Cd_Bico,Cd_Bomba,Cd_PessoaUsuaria,Cd_Produto,Cd_SisTubulacao)) As Qt_DiferencaCheckSum")
        SQL.AppendLine("FROM   Bico")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @Cd_PessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico = @Cd_Bico")

        Return SQL.ToString

    End Function
    Friend Shared Function _obterBicosQueDeveraoSerBloqueadosSQL() As Object
        Dim SQL As New System.Text.StringBuilder


        SQL.AppendLine("Select Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_Mangueira")
        SQL.AppendLine("FROM   Bico")
        SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        SQL.AppendLine("WHERE AutomacaoBomba.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("      And AutomacaoBomba.Cd_AutomacaoBomba = @CdAutomacaoBomba")
        SQL.AppendLine("      And AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa <> 0")
        SQL.AppendLine("      And Bico.No_TipoControleResponsabilidade =").Append(CInt(Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno))
        ' IsNull makes a NULL flag count as "not blocked", so nozzles whose flag was never set are
        ' picked up as well.
        SQL.AppendLine("      And (IsNull(Bico.Ic_BloqueadoPorFaltaDeCaixa,0) =0 )")
        ' A register code of NULL and one of 0 are both treated as "no register".
        ' _obterBicosQueDeveraoSerLiberadosSQL negates this same pair of tests, so the two lists
        ' never share a nozzle.
        SQL.AppendLine("      And (Bico.Cd_Caixa IS NULL Or Bico.Cd_Caixa = 0)")
        SQL.AppendLine("      And Bico.Ic_Ativo = 1")

        Return SQL.ToString
    End Function

    ''' <summary>
    ''' The counterpart of _obterBicosQueDeveraoSerBloqueadosSQL: active TrocoDeTurno nozzles under
    ''' the same kind of automation that now have a register but are still marked as blocked.
    ''' Together with _atualizarIcBloqueadoPorFaltaDeCaixaSQL, the two lists let the caller set and
    ''' clear the blocked flag.
    ''' </summary>
    Friend Shared Function _obterBicosQueDeveraoSerLiberadosSQL() As Object
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("       Bico.Cd_AutomacaoBomba,")
        SQL.AppendLine("       Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.De_EnderecoLogicoBico,")
        SQL.AppendLine("       Bico.No_Bomba,")
        SQL.AppendLine("       Bico.No_Mangueira")
        SQL.AppendLine("FROM   Bico")
        SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        SQL.AppendLine("WHERE  AutomacaoBomba.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And AutomacaoBomba.Cd_AutomacaoBomba = @CdAutomacaoBomba")
        SQL.AppendLine("       And AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa <> 0")
        SQL.AppendLine("       And Bico.No_TipoControleResponsabilidade =").Append(CInt(Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno))
        ' Not (IS NULL Or = 0) means a register code other than 0 is present. A NULL Cd_Caixa
        ' makes the inner Or true, so the Not makes it false and the nozzle is excluded.
        SQL.AppendLine("       And Not (Bico.Cd_Caixa IS NULL Or Bico.Cd_Caixa = 0)")
        SQL.AppendLine("       And IsNull(Bico.Ic_BloqueadoPorFaltaDeCaixa,0) <> 0")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")

        Return SQL.ToString
    End Function

    Friend Shared Function _atualizarIcBloqueadoPorFaltaDeCaixaSQL() As Object
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("Set    Ic_BloqueadoPorFaltaDeCaixa =@IcBloqueadoPorFaltaDeCaixa")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Bico.Cd_Bico =@CdBico")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Flags every active nozzle of a product for a price send by setting Fl_AlterarPrecoAutomacao
    ''' to 1. The flag is only set here; clearing it is up to other code.
    ''' </summary>
    Friend Shared Function _alterarPrecoBicoSQL() As Object
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("Set    Fl_AlterarPrecoAutomacao = 1")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Bico.Cd_Produto =@CdProduto")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")
        Return SQL.ToString
    End Function

    ''' <summary>
    ''' Three statements in a fixed order: give the nozzle the current value of the
    ''' 'No_SequenciaDeEncerrante' counter in SequenciadorGeral, advance the counter by 1, then read
    ''' back the value the nozzle got. The order makes each call take the counter before it moves.
    ''' Example: with No_Sequencial at 41, the nozzle gets 41, the counter becomes 42, and the final
    ''' SELECT returns 41.
    ''' </summary>
    Friend Shared Function _atribuirSequenciaDeEncerranteAoBicoSQL() As Object
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        ' If SequenciadorGeral has no row for this attribute, the subquery yields NULL, so the
        ' nozzle's sequence becomes NULL and the later UPDATE changes nothing.
        SQL.AppendLine("Set    No_SequenciaDeEncerrante = (Select  SequenciadorGeral.No_Sequencial")
        SQL.AppendLine("                                   FROM    SequenciadorGeral")
        SQL.AppendLine("                                   WHERE  Nm_Atributo = 'No_SequenciaDeEncerrante')")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Bico.Cd_Bico =@CdBico")
        SQL.AppendLine("UPDATE SequenciadorGeral ")
        SQL.AppendLine("SET    No_Sequencial = No_Sequencial + 1")
        SQL.AppendLine("WHERE  Nm_Atributo = 'No_SequenciaDeEncerrante'")
        ' This final SELECT is the only result set of the script, so a scalar read returns the
        ' newly assigned sequence. It is read from Bico rather than from the counter, which has
        ' already moved on.
        SQL.AppendLine("Select No_SequenciaDeEncerrante")
        SQL.AppendLine("From   Bico")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Bico.Cd_Bico =@CdBico")
        Return SQL.ToString
    End Function

    Friend Shared Function _atualizarBicoComQuebraContinuidadeEncerrantesSQL(ByVal CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        ' Each sequence with a fill in the window gets its own row. A nozzle with no fill in the
        ' window gets one row holding the highest sequence it used before yesterday, or 0 if it
        ' has never had a fill.
        SQL.AppendLine("         IsNull(IsNull(Abastecimento.No_SequenciaDeEncerrante,(SELECT Max(Abastecimento2.No_SequenciaDeEncerrante)")
        SQL.AppendLine("                                                               FROM   Abastecimento As Abastecimento2")
        SQL.AppendLine("                                                               WHERE  Abastecimento2.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                                      And Abastecimento2.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("                                                                      And Abastecimento2.Dt_Termino < Convert(Date,DATEADD(DAY,-1,GETDATE())))),0) As No_SequenciaDeEncerrante")
        SQL.AppendLine("INTO    #BicosComVenda")
        SQL.AppendLine("FROM    Bico")
        SQL.AppendLine("        LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        ' Convert(Date, ...) cuts the time, so a run at any hour on day D covers D-1 00:00 through
        ' D+1 00:00, both ends included by Between. A fill ending exactly at D+1 00:00:00
        ' therefore counts.
        SQL.AppendLine("                  And Abastecimento.Dt_Termino Between Convert(Date,DATEADD(DAY,-1,GETDATE())) And Convert(Date,DATEADD(DAY,1,GETDATE()))")
        SQL.AppendLine("WHERE Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("      And Bico.Ic_Ativo = 1")
        SQL.AppendLine("GROUP BY Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        SQL.AppendLine("         Abastecimento.No_SequenciaDeEncerrante")
        SQL.AppendLine("ORDER BY Bico.Cd_Bico")
        SQL.AppendLine("")
        ' For each nozzle and sequence row of #BicosComVenda, computes the start reading, end
        ' reading and litres sold, and stores them in #VendaPorBico. Only fills of origin 1 or 2
        ' are used for the readings.
        SQL.AppendLine("SELECT   #BicosComVenda.Cd_PessoaUsuaria,")
        SQL.AppendLine("         #BicosComVenda.Cd_Bico,")
        SQL.AppendLine("         #BicosComVenda.No_SequenciaDeEncerrante,")
        ' Start reading: the closing reading of the last fill before yesterday in the same
        ' sequence; failing that, the earliest fill up to the window's end, taken as closing minus
        ' litres and rounded to 3; failing both, 0. Example: no earlier fill in sequence 7, and
        ' the first fill closed at 500.250 after 20.250 litres, so the start is 480.000.
        SQL.AppendLine("         IsNull(IsNull((SELECT   TOP 1")
        SQL.AppendLine("                                 No_EncerranteFechamento")
        SQL.AppendLine("                        FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                        WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                 And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                 And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                 And Abastecimento2.Dt_Termino < Convert(Date,DATEADD(DAY,-1,GETDATE()))")
        SQL.AppendLine("                                 And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                                 ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc,")
        SQL.AppendLine("                                 Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("          (SELECT   TOP 1")
        SQL.AppendLine("                    Round(No_EncerranteFechamento - Qt_Litros, 3)")
        SQL.AppendLine("                    FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                    WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                             And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                             And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                             And Abastecimento2.Dt_Termino <= Convert(Date,DATEADD(DAY,1,GETDATE()))")
        SQL.AppendLine("                             And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                             ORDER BY Abastecimento2.Dt_Termino)),0) As No_EncerranteInicial,")
        ' End reading: the closing reading of the latest fill up to the window's end in the same
        ' sequence; failing that, the latest before yesterday; failing both, 0. The outer IsNull
        ' means a nozzle with no qualifying fill gets 0 for both readings and a difference of 0.
        SQL.AppendLine("          IsNull(IsNull((SELECT   TOP 1")
        SQL.AppendLine("                                  No_EncerranteFechamento")
        SQL.AppendLine("                         FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                         WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                  And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                  And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                  And Abastecimento2.Dt_Termino <= Convert(Date,DATEADD(DAY,1,GETDATE()))")
        SQL.AppendLine("                                  And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                         ORDER BY Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("           (SELECT   TOP 1")
        SQL.AppendLine("                     No_EncerranteFechamento")
        SQL.AppendLine("            FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("            WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                     And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                     And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                     And Abastecimento2.Dt_Termino < Convert(Date,DATEADD(DAY,-1,GETDATE()))")
        SQL.AppendLine("                     And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                     ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc,")
        SQL.AppendLine("                     Abastecimento2.Dt_Termino Desc)),0) As No_EncerranteFinal,")
        ' The litres sold cover only the window and the same sequence, and this sum has no origin
        ' filter, unlike the readings. No fill in the window makes it 0.
        SQL.AppendLine("          IsNull((SELECT  SUM(Abastecimento2.Qt_Litros)")
        SQL.AppendLine("                  FROM    Abastecimento As Abastecimento2")
        SQL.AppendLine("                  WHERE   Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                          And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                          And Abastecimento2.Dt_Termino Between Convert(Date,DATEADD(DAY,-1,GETDATE())) And Convert(Date,DATEADD(DAY,1,GETDATE()))")
        SQL.AppendLine("                          And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante),0) As Qt_Venda")
        SQL.AppendLine("INTO     #VendaPorBico")
        SQL.AppendLine("FROM     #BicosComVenda")
        SQL.AppendLine("ORDER BY #BicosComVenda.Cd_Bico")
        SQL.AppendLine("")
        ' This removes only the rows of @CdPessoaUsuaria. Only this user's rows are then
        ' reinserted.
        SQL.AppendLine("Delete BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("")
        ' Example: start 1000.000, end 1210.000, sale 200.000, so |1210 - 1000 - 200| = 10, which
        ' is at least 5, and the row is stored. A difference of exactly 5.000 also counts. The two
        ' zeros fill the last two columns of the target table by position, so its column order
        ' must match this SELECT.
        SQL.AppendLine("INSERT INTO BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("SELECT   Cd_PessoaUsuaria,")
        SQL.AppendLine("Cd_Bico,")
        SQL.AppendLine("No_SequenciaDeEncerrante,")
        SQL.AppendLine("No_EncerranteInicial,")
        SQL.AppendLine("No_EncerranteFinal,")
        SQL.AppendLine("Qt_Venda,")
        SQL.AppendLine("0 As No_Atualizacao,")
        SQL.AppendLine("0 As No_BDFezAtualizacao")
        SQL.AppendLine("FROM     #VendaPorBico")
        SQL.AppendLine("WHERE Abs(No_EncerranteFinal - No_EncerranteInicial - Qt_Venda) >= 5")
        SQL.AppendLine("")
        ' Dropping the temp tables at the end lets the same script run again on the same
        ' connection without SELECT INTO finding them still there.
        SQL.AppendLine("IF OBJECT_ID('tempdb..#BicosComVenda') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #BicosComVenda")
        SQL.AppendLine("IF OBJECT_ID('tempdb..#VendaPorBico') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #VendaPorBico")
        SQL.AppendLine("")

        Return SQL.ToString

    End Function

    Friend Shared Function _reenviarPrecoParaBicosSQL(ByVal CdPessoaUsuaria As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Bico")
        SQL.AppendLine("Set    Fl_AlterarPrecoAutomacao = 1")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Ic_Ativo = 1")

        Return SQL.ToString

    End Function

    Friend Shared Function _enviarPrecoParaBicosSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Bico")
        SQL.AppendLine("Set    Fl_AlterarPrecoAutomacao = 1")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_Produto = @CdProduto")
        SQL.AppendLine("       And Ic_Ativo = 1")

        Return SQL.ToString

    End Function
    Friend Shared Function _atualizarResponsabilidadesSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixa As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("UPDATE Bico")
        SQL.AppendLine("SET    Cd_Caixa = @CdCaixa,")
        SQL.AppendLine("       Ic_BaixaAutomatica = 0,")
        SQL.AppendLine("       Cd_Veiculo = NULL ")
        SQL.AppendLine("WHERE  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico = @CdBico")
        SQL.AppendLine("       And Ic_Ativo = 1")

        Return SQL.ToString

    End Function
    Friend Shared Function _obterUltimoCaixaQueAssumiuResponsabilidadeSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer, ByVal CdCaixaAtual As Integer) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   TOP 1")
        SQL.AppendLine("         RespBico.Cd_Caixa")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         INNER JOIN RespBico ON RespBico.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And RespBico.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Bico.Cd_Bico = @CdBico")
        SQL.AppendLine("         And Bico.Ic_Ativo = 1")
        SQL.AppendLine("         And RespBico.Cd_Caixa <> @CdCaixaAtual")
        SQL.AppendLine("ORDER BY RespBico.Dt_RespBico Desc")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Returns the last electronic closing reading for a logical address, taking only fills of
    ''' origin 1 or 2. The address is matched on the fill rows themselves, and Bico is not joined.
    ''' </summary>
    Friend Shared Function _ObterUltimoEncerranteEletronicoSQL(ByVal CdPessoaUsuaria As Integer, ByVal DeEnderecoLogicoBico As String) As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   TOP 1 No_EncerranteFechamento")
        SQL.AppendLine("FROM     Abastecimento")
        SQL.AppendLine("WHERE    Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And De_EnderecoLogicoBico = @DeEnderecoLogicoBico")
        SQL.AppendLine("         And Tp_OrigemRegistro IN (1,2)")
        ' When two fills end at the same Dt_Termino, No_Contador and then Cd_Abastecimento decide
        ' which comes first, so TOP 1 gives the same row on every run.
        SQL.AppendLine("ORDER BY Dt_Termino Desc,")
        SQL.AppendLine("         No_Contador Desc,")
        SQL.AppendLine("         Cd_Abastecimento Desc")
        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Clears the register on the user's active nozzles of control type 1 whose automation blocks
    ''' nozzles when a register closes, and whose current register has Cd_Situacao above 1. The
    ''' UPDATE ... FROM form lets those conditions come from the joined tables.
    ''' </summary>
    Friend Shared Function _excluirResponsabilidadeDeCaixaFechadoSQL(ByVal CdPessoaUsuaria As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Update Bico")
        SQL.AppendLine("Set    Cd_Caixa = Null")
        ' All the joins are inner. A nozzle with no register (Cd_Caixa NULL) finds no Caixa row
        ' and is skipped, and the user must also have a row in EmpresaUsuaria, or nothing is
        ' updated.
        SQL.AppendLine("FROM   EmpresaUsuaria")
        SQL.AppendLine("       INNER JOIN Bico ON Bico.Cd_PessoaUsuaria = EmpresaUsuaria.Cd_PessoaUsuaria")
        SQL.AppendLine("       INNER JOIN Caixa ON Caixa.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And Caixa.Cd_Caixa = Bico.Cd_Caixa")
        SQL.AppendLine("       INNER JOIN AutomacaoBomba ON AutomacaoBomba.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                  And AutomacaoBomba.Cd_AutomacaoBomba = Bico.Cd_AutomacaoBomba")
        SQL.AppendLine("WHERE  AutomacaoBomba.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And AutomacaoBomba.Ic_BloquearBicoQuandoFecharCaixa <> 0")
        SQL.AppendLine("       And Caixa.Cd_Situacao > 1")
        ' The control type here is the literal 1, not the enumerator value the other scripts write
        ' in.
        SQL.AppendLine("       And Bico.No_TipoControleResponsabilidade = 1")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Reads the responsibility control type of one active nozzle. No row comes back when the
    ''' nozzle is inactive or missing.
    ''' </summary>
    Friend Shared Function _obterTipoControleResponsabilidadeDoBicoSQL(ByVal CdPessoaUsuaria As Integer, ByVal CdBico As Integer) As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("Select No_TipoControleResponsabilidade")
        SQL.AppendLine("From   Bico")
        SQL.AppendLine("Where  Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_Bico = @CdBico")
        SQL.AppendLine("       And Ic_Ativo = 1")

        Return SQL.ToString

    End Function
    Friend Shared Function _verificaSeHouveTrocaDeTurnoSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' These are T-SQL comments sent with the query. Each is closed by AppendLine; if Append
        ' were used, the "---" would comment out the SELECT that follows.
        SQL.AppendLine("---Se a quantidade de bico com caixa for igual a")
        SQL.AppendLine("---quantidade de bico então houve troca de turno")
        ' The inner count has no Ic_Ativo condition, while the outer count is limited to the
        ' register, so inactive TrocoDeTurno nozzles raise the total that the register must cover.
        ' The enumerator literal and ") Then 1" land at the start of the next text line, which
        ' T-SQL reads as ordinary whitespace.
        SQL.AppendLine("Select Case When Count(*) = (Select Count(*) From  Bico Where Cd_PessoaUsuaria = @CdPessoaUsuaria  And No_TipoControleResponsabilidade =").Append(CInt(Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno)).Append(") Then 1")
        SQL.AppendLine("            Else 0")
        SQL.AppendLine("       End")
        SQL.AppendLine("From   Bico")
        SQL.AppendLine("Where  Cd_PessoaUsuaria =@CdPessoaUsuaria")
        SQL.AppendLine("       And Cd_Caixa =@CdCaixa")
        SQL.AppendLine("       And No_TipoControleResponsabilidade = ").Append(CInt(Enumerador.NoTipoControleResponsabilidade.TrocoDeTurno))

        Return SQL.ToString

    End Function
    Friend Shared Function _obterControleDeEncerranteSQL() As String
        Dim SQL As New System.Text.StringBuilder

        ' Dropping #Encerrante first lets the script run again on the same connection after an
        ' earlier run stopped before its final drop.
        SQL.AppendLine("if object_id('tempdb..#Encerrante') is not null")
        SQL.AppendLine("   drop table #Encerrante")
        SQL.AppendLine("")
        SQL.AppendLine("--Dados")
        SQL.AppendLine("SELECT Bico.Cd_Bico,")
        SQL.AppendLine("       Bico.Cd_Bomba,")
        SQL.AppendLine("	   Bico.Cd_Produto,")
        SQL.AppendLine("	   Produto.Nm_Produto,")
        ' Start reading: the closing reading of the last fill before @DtInicial; failing that, the
        ' first fill on @DtInicial itself, taken as closing minus litres. Example: none before,
        ' and the first fill of the day closed at 2000.000 after 30.000 litres, so the start is
        ' 1970.000.
        SQL.AppendLine("	   IsNull((SELECT   TOP 1")
        SQL.AppendLine("        	            Abastecimento.No_EncerranteFechamento")
        SQL.AppendLine("        	    FROM     Abastecimento")
        SQL.AppendLine("        		WHERE    Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("        		         And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("        				 And Abastecimento.Tp_OrigemRegistro = 1")
        SQL.AppendLine("        				 And Convert(Date,Abastecimento.Dt_Termino) < @DtInicial")
        SQL.AppendLine("        	    ORDER BY Dt_Termino Desc),(SELECT   TOP 1")
        SQL.AppendLine("                                    	            Abastecimento.No_EncerranteFechamento - Abastecimento.Qt_Litros")
        SQL.AppendLine("                                    	   FROM     Abastecimento")
        SQL.AppendLine("                                    	   WHERE    Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                                    		        And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("                                    				And Abastecimento.Tp_OrigemRegistro = 1")
        SQL.AppendLine("                                    				And Convert(Date,Abastecimento.Dt_Termino) = @DtInicial")
        SQL.AppendLine("                                    	   ORDER BY Dt_Termino)) As No_EncerranteInicial,")
        ' End reading: the closing reading of the last fill on or before @DtFinal, including fills
        ' before the period, so a nozzle idle during the period gets its previous reading.
        SQL.AppendLine("	   (SELECT   TOP 1")
        SQL.AppendLine("	             Abastecimento.No_EncerranteFechamento")
        SQL.AppendLine("	    FROM     Abastecimento")
        SQL.AppendLine("		WHERE    Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("		         And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("				 And Abastecimento.Tp_OrigemRegistro = 1")
        SQL.AppendLine("				 And Convert(Date,Abastecimento.Dt_Termino) <= @DtFinal")
        SQL.AppendLine("	    ORDER BY Dt_Termino Desc) As No_EncerranteFinal,")
        ' Litres within the period are split by Ic_Afericao: a non-zero flag goes to Qt_Afericao
        ' and 0 or NULL to Qt_Venda, so each fill counts in exactly one of the two. Each sum is 0
        ' when nothing matches.
        SQL.AppendLine("	    IsNull((SELECT   Sum(Abastecimento.Qt_Litros)")
        SQL.AppendLine("	            FROM     Abastecimento")
        SQL.AppendLine("		        WHERE    Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("		                 And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("		       	   	     And Abastecimento.Tp_OrigemRegistro = 1")
        SQL.AppendLine("		       		     And Convert(Date,Abastecimento.Dt_Termino) Between @DtInicial And @DtFinal")
        SQL.AppendLine("		       		     And IsNull(Abastecimento.Ic_Afericao,0) <> 0),0) As Qt_Afericao,")
        SQL.AppendLine("	    IsNull((SELECT   Sum(Abastecimento.Qt_Litros)")
        SQL.AppendLine("	           FROM      Abastecimento")
        SQL.AppendLine("		       WHERE     Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("		                 And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("		       		     And Abastecimento.Tp_OrigemRegistro = 1")
        SQL.AppendLine("		       		     And Convert(Date,Abastecimento.Dt_Termino) Between @DtInicial And @DtFinal")
        SQL.AppendLine("		       		     And IsNull(Abastecimento.Ic_Afericao,0) = 0),0) As Qt_Venda")
        SQL.AppendLine("INTO   #Encerrante")
        SQL.AppendLine("FROM   Bico")
        SQL.AppendLine("       INNER JOIN Produto ON Produto.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("	              And Produto.Cd_Produto = Bico.Cd_Produto")
        SQL.AppendLine("WHERE  Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("       And Bico.Ic_Ativo = 1")
        SQL.AppendLine("")
        SQL.AppendLine("")
        SQL.AppendLine("-- Encerrante")
        ' Section 1, one line per nozzle: "#-B", the nozzle code padded to two digits, then the
        ' start and end readings and the sale. Example: nozzle 7 gives "#-B07".
        SQL.AppendLine("SELECT   '#-B' + Right('00' + Convert(Varchar,Cd_Bico),2) + ")
        ' Each reading is printed as its integer part, a dot and three decimals, padded with zeros
        ' on the left to 11 characters. Example: 1234.567 gives integer 1234 and fraction 0.567;
        ' "0.567" keeps its last 3 characters, "567"; "0000000000" + "1234" + "." + "567" then
        ' keeps its last 11 characters, "0001234.567".
        SQL.AppendLine("         ' I '  + Right('0000000000' + Convert(Varchar,Convert(Integer,No_EncerranteInicial),2) + '.' + Right(Convert(Varchar,Convert(Numeric(11,3),No_EncerranteInicial) - Convert(Integer,No_EncerranteInicial),2),3),11) + ")
        SQL.AppendLine("		 ' F '  + Right('0000000000' + Convert(Varchar,Convert(Integer,No_EncerranteFinal),2) + '.' + Right(Convert(Varchar,Convert(Numeric(11,3),No_EncerranteFinal) - Convert(Integer,No_EncerranteFinal),2),3),11) + ")
        ' FORMAT pads the sale to 8 integer digits and 3 decimals. Example: 45.5 becomes
        ' "00000045.500".
        SQL.AppendLine("		 ' V ' + FORMAT(Convert(Numeric(15,3),Qt_Venda),'00000000.000') As Ds_Linha,")
        SQL.AppendLine("         1 As No_Relatorio")
        SQL.AppendLine("FROM     #Encerrante")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ALL")
        SQL.AppendLine("")
        SQL.AppendLine("-- Venda por produto")
        ' Section 2: litres sold per product. The name is cut to 26 characters, trimmed and padded
        ' with spaces back to 26, so the " V " column lines up. The Substring keeps the Replicate
        ' count from going below 0 for long names.
        SQL.AppendLine("SELECT   RTrim(Substring(Nm_Produto,1,26)) + Replicate(' ',26 - Len(RTrim(Substring(Nm_Produto,1,26)))) + ")
        SQL.AppendLine("         ' V ' + FORMAT(Convert(Numeric(15,3),Sum(Qt_Venda)),'000000000000000.000') As Ds_Linha,")
        SQL.AppendLine("         2 As No_Relatorio")
        SQL.AppendLine("FROM     #Encerrante")
        SQL.AppendLine("GROUP BY Cd_Produto,")
        SQL.AppendLine("         Nm_Produto")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ALL")
        SQL.AppendLine("")
        SQL.AppendLine("--'Valor Total")
        ' Section 3: total litres sold. "TOTAL" is padded to 36 characters and the number is
        ' right-aligned in 12. Example: a total of 1234.5 prints as "1234.500" (8 characters)
        ' after 4 spaces, so the line is 5 + 31 + 4 + 8 = 48 characters.
        SQL.AppendLine("Select   'TOTAL' + Replicate(' ',36 - Len(RTrim(Substring('TOTAL',1,36)))) + ")
        SQL.AppendLine("         + Replicate(' ',12 - Len(RTrim(Convert(Varchar,Convert(Numeric(15,3),Sum(Qt_Venda)))))) + Convert(Varchar,Convert(Numeric(15,3),Sum(Qt_Venda))) As Ds_Linha,")
        SQL.AppendLine("         3 As No_Relatorio")
        SQL.AppendLine("FROM     #Encerrante")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ALL")
        SQL.AppendLine("")
        SQL.AppendLine("--Aferição por produto")
        ' Section 4: the same layout as section 2, using the calibration litres (Qt_Afericao)
        ' instead of sales.
        SQL.AppendLine("SELECT   RTrim(Substring(Nm_Produto,1,26)) + Replicate(' ',26 - Len(RTrim(Substring(Nm_Produto,1,26)))) + ")
        SQL.AppendLine("         ' V ' + FORMAT(Convert(Numeric(15,3),Sum(Qt_Afericao)),'000000000000000.000') As Ds_Linha,")
        SQL.AppendLine("         4 As No_Relatorio")
        SQL.AppendLine("FROM     #Encerrante")
        SQL.AppendLine("GROUP BY Cd_Produto,")
        SQL.AppendLine("         Nm_Produto")
        SQL.AppendLine("")
        SQL.AppendLine("UNION ALL")
        SQL.AppendLine("")
        SQL.AppendLine("--Valor Total Aferição")
        ' Section 5: the same layout as section 3, for total calibration litres.
        SQL.AppendLine("Select   'TOTAL' + Replicate(' ',36 - Len(RTrim(Substring('TOTAL',1,36)))) + ")
        SQL.AppendLine("         + Replicate(' ',12 - Len(RTrim(Convert(Varchar,Convert(Numeric(15,3),Sum(Qt_Afericao)))))) + Convert(Varchar,Convert(Numeric(15,3),Sum(Qt_Afericao))) As Ds_Linha,")
        SQL.AppendLine("         5 As No_Relatorio")
        SQL.AppendLine("FROM     #Encerrante")
        SQL.AppendLine("")
        SQL.AppendLine("-- Apaga tabela temporaria")
        ' The final drop removes #Encerrante once the result has been built, so it does not stay
        ' in the session.
        SQL.AppendLine("if object_id('tempdb..#Encerrante') is not null")
        SQL.AppendLine("   drop table #Encerrante")
        Return SQL.ToString
    End Function

    Friend Shared Function _obterQuantidadeDeBicoSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT")
        SQL.AppendLine("         Count(Cd_Bico) As QtBicos")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Bico.Ic_Ativo = @IcBicoAtivo")

        Return SQL.ToString

    End Function
    ''' <summary>
    ''' Reads the stored status of one nozzle without an Ic_Ativo condition, so inactive nozzles are
    ''' answered too. No row comes back when the nozzle does not exist.
    ''' </summary>
    Friend Shared Function _consultarStatusDoBicoNoBancoSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT")
        SQL.AppendLine("         De_Status")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Bico.Cd_Bico = @CdBico")

        Return SQL.ToString

    End Function
    Friend Shared Function _bicosComRemanescenteSQL() As String

        Dim SQL As New System.Text.StringBuilder

        ' Both temp tables are dropped at the start, so a run that left them on the connection
        ' does not make the SELECT INTO statements below fail.
        SQL.AppendLine("IF OBJECT_ID('tempdb..#BicosComVenda') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #BicosComVenda")
        SQL.AppendLine("")
        SQL.AppendLine("IF OBJECT_ID('tempdb..#VendaPorBico') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #VendaPorBico")
        SQL.AppendLine("")
        ' Convert(Date, ...) on Dt_Termino compares whole days, so Between @DtInicial And @DtFinal
        ' covers both end days in full. A nozzle with no fill in the period falls back to its
        ' highest sequence before @DtInicial, or to 0.
        SQL.AppendLine("SELECT   Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        SQL.AppendLine("         IsNull(IsNull(Abastecimento.No_SequenciaDeEncerrante,(SELECT Max(Abastecimento2.No_SequenciaDeEncerrante)")
        SQL.AppendLine("                                                               FROM   Abastecimento As Abastecimento2")
        SQL.AppendLine("                                                               WHERE  Abastecimento2.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                                      And Abastecimento2.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("                                                                      And Convert(Date,Abastecimento2.Dt_Termino) < @DtInicial)),0) As No_SequenciaDeEncerrante")
        SQL.AppendLine("INTO     #BicosComVenda")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                   And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("                   And Convert(Date,Abastecimento.Dt_Termino) Between @DtInicial And @DtFinal")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("GROUP BY Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        SQL.AppendLine("         Abastecimento.No_SequenciaDeEncerrante")
        SQL.AppendLine("ORDER BY Bico.Cd_Bico")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT   #BicosComVenda.Cd_Bico,")
        SQL.AppendLine("         #BicosComVenda.No_SequenciaDeEncerrante,")
        ' The readings follow the same fallbacks as the daily rebuild, but bounded by @DtInicial
        ' and @DtFinal. A nozzle with no qualifying fill gets 0 for the start reading, the end
        ' reading and the sale, so its difference is 0.
        SQL.AppendLine("         IsNull(IsNull((SELECT   TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) < @DtInicial")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc, ")
        SQL.AppendLine("                                Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("                      (SELECT   TOP 1")
        SQL.AppendLine("                                Round(No_EncerranteFechamento - Qt_Litros,3)")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) <= @DtFinal")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                 ORDER BY Abastecimento2.Dt_Termino)),0) As No_EncerranteInicial,")
        SQL.AppendLine("         IsNull(IsNull((SELECT  TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) <= @DtFinal")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("                     (SELECT    TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) < @DtInicial")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc, ")
        SQL.AppendLine("                                Abastecimento2.Dt_Termino Desc)),0) As No_EncerranteFinal,")
        SQL.AppendLine("        IsNull((SELECT  SUM(Abastecimento2.Qt_Litros)")
        SQL.AppendLine("                FROM    Abastecimento As Abastecimento2")
        SQL.AppendLine("                WHERE   Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                        And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                        And Convert(Date,Abastecimento2.Dt_Termino) Between @DtInicial And @DtFinal")
        SQL.AppendLine("                        And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante),0) As Qt_Venda")
        SQL.AppendLine("INTO     #VendaPorBico")
        SQL.AppendLine("FROM     #BicosComVenda")
        SQL.AppendLine("ORDER BY #BicosComVenda.Cd_Bico")
        SQL.AppendLine("")
        ' The LEFT JOIN takes the distinct nozzles of #VendaPorBico, so a nozzle that changed
        ' sequence in the period still appears once. #VendaPorBico holds only this user's
        ' nozzles, so joining on Cd_Bico alone matches the right rows.
        SQL.AppendLine("SELECT   Bico.*,")
        ' A nozzle is marked 1 if any of its sequences has an absolute difference above 1.
        ' Example: sequences with differences 0.4 and -1.5 give 1, because |-1.5| > 1.
        SQL.AppendLine("         IsNull((SELECT Max(Case When Abs(#VendaPorBico.No_EncerranteFinal - #VendaPorBico.No_EncerranteInicial - #VendaPorBico.Qt_Venda) > 1 Then 1")
        SQL.AppendLine("                                 Else 0")
        SQL.AppendLine("                            End)")
        SQL.AppendLine("                 FROM   #VendaPorBico")
        SQL.AppendLine("                 WHERE  #VendaPorBico.Cd_Bico = Bico.Cd_Bico),0) As Ic_ExisteQuebraContinuidadeEncerrante,")
        ' The count comes from the stored table as it is now, not from this period's calculation,
        ' so it can differ from the derived flag until a rebuild script has run.
        SQL.AppendLine("         (SELECT COUNT(*)")
        SQL.AppendLine("          FROM   BicosComQuebraContinuidadeEncerrantes")
        SQL.AppendLine("          WHERE  BicosComQuebraContinuidadeEncerrantes.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                 And BicosComQuebraContinuidadeEncerrantes.Cd_Bico = Bico.Cd_Bico) As Qt_DescontinuidadeAtual,")
        ' This Max is taken over signed differences, unlike the flag above. In the same example,
        ' 0.4 and -1.5 give 0.4. A nozzle with no row in #VendaPorBico gets 0.
        SQL.AppendLine("         IsNull((SELECT Max(#VendaPorBico.No_EncerranteFinal - #VendaPorBico.No_EncerranteInicial - #VendaPorBico.Qt_Venda)")
        SQL.AppendLine("                 FROM   #VendaPorBico")
        SQL.AppendLine("                 WHERE  #VendaPorBico.Cd_Bico = Bico.Cd_Bico),0) As Qt_Diferenca")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         LEFT JOIN (SELECT DISTINCT Cd_Bico FROM #VendaPorBico) As VendaPorBico ON VendaPorBico.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")

        Return SQL.ToString

    End Function

    Friend Shared Function _encerranteInicialFinalEVendaSQL() As String

        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("IF OBJECT_ID('tempdb..#BicosComVenda') IS NOT NULL")
        SQL.AppendLine("DROP TABLE #BicosComVenda")
        SQL.AppendLine("SELECT   Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        SQL.AppendLine("         IsNull(IsNull(Abastecimento.No_SequenciaDeEncerrante,(SELECT Max(Abastecimento2.No_SequenciaDeEncerrante)")
        SQL.AppendLine("                                                               FROM   Abastecimento As Abastecimento2")
        SQL.AppendLine("                                                               WHERE  Abastecimento2.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                                                                      And Abastecimento2.Cd_Bico = Bico.Cd_Bico")
        SQL.AppendLine("                                                                      And Abastecimento2.Tp_OrigemRegistro <> 4")
        ' Fills with origin 4 are left out of the fallback sequence search for nozzles that had no
        ' sale on the day.
        SQL.AppendLine("                                                                      And Convert(Date,Abastecimento2.Dt_Termino) < @DtFechamento)),0) As No_SequenciaDeEncerrante")
        SQL.AppendLine("INTO     #BicosComVenda")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         LEFT JOIN Abastecimento ON Abastecimento.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Abastecimento.Cd_Bico = Bico.Cd_Bico")
        ' Between @DtFechamento And @DtFechamento on the date part covers exactly that one day.
        SQL.AppendLine("                    And Convert(Date,Abastecimento.Dt_Termino) Between @DtFechamento And @DtFechamento")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        ' IsNull turns a missing joined fill into 0, so nozzles with no fill on the day pass this
        ' filter and still get a row.
        SQL.AppendLine("         And IsNull(Abastecimento.Tp_OrigemRegistro,0) <> 4")
        SQL.AppendLine("GROUP BY Bico.Cd_PessoaUsuaria,")
        SQL.AppendLine("         Bico.Cd_Bico,")
        SQL.AppendLine("         Abastecimento.No_SequenciaDeEncerrante")
        SQL.AppendLine("ORDER BY Bico.Cd_Bico")
        SQL.AppendLine("")
        SQL.AppendLine("SELECT   #BicosComVenda.Cd_Bico,")
        SQL.AppendLine("         #BicosComVenda.No_SequenciaDeEncerrante,")
        SQL.AppendLine("         IsNull(IsNull((SELECT  TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) < @DtFechamento")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc, ")
        SQL.AppendLine("                                Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("                      (SELECT   TOP 1")
        SQL.AppendLine("                                Round(No_EncerranteFechamento - Qt_Litros,3)")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) <= @DtFechamento")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                 ORDER BY Abastecimento2.Dt_Termino)),0) As No_EncerranteInicial,")
        SQL.AppendLine("         IsNull(IsNull((SELECT  TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) <= @DtFechamento")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.Dt_Termino Desc),")
        SQL.AppendLine("                     (SELECT    TOP 1")
        SQL.AppendLine("                                No_EncerranteFechamento")
        SQL.AppendLine("                       FROM     Abastecimento As Abastecimento2")
        SQL.AppendLine("                       WHERE    Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                                And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                                And Abastecimento2.Tp_OrigemRegistro IN (1,2)")
        SQL.AppendLine("                                And Convert(Date,Abastecimento2.Dt_Termino) < @DtFechamento")
        SQL.AppendLine("                                And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante")
        SQL.AppendLine("                       ORDER BY Abastecimento2.No_SequenciaDeEncerrante Desc, ")
        SQL.AppendLine("                                Abastecimento2.Dt_Termino Desc)),0) As No_EncerranteFinal,")
        ' The sale adds up all litres of the day in the sequence with no origin filter, while the
        ' readings use only origins 1 and 2.
        SQL.AppendLine("         IsNull((SELECT  SUM(Abastecimento2.Qt_Litros)")
        SQL.AppendLine("                 FROM    Abastecimento As Abastecimento2")
        SQL.AppendLine("                 WHERE   Abastecimento2.Cd_PessoaUsuaria = #BicosComVenda.Cd_PessoaUsuaria")
        SQL.AppendLine("                         And Abastecimento2.Cd_Bico = #BicosComVenda.Cd_Bico")
        SQL.AppendLine("                         And Convert(Date,Abastecimento2.Dt_Termino) Between @DtFechamento And @DtFechamento")
        SQL.AppendLine("                         And Abastecimento2.No_SequenciaDeEncerrante = #BicosComVenda.No_SequenciaDeEncerrante),0) As Qt_Venda")
        SQL.AppendLine("FROM     #BicosComVenda")
        SQL.AppendLine("ORDER BY #BicosComVenda.Cd_Bico")

        Return SQL.ToString

    End Function

    ''' <summary>
    ''' Lists every tank number on the nozzle's piping system, in ascending order, joined through
    ''' SisTubulacao. Unlike ObterSelectTanqueDoBicoSQL, which returns a single minimum with a 0
    ''' fallback, it returns one row per tank, no rows when none is linked, and it does not check
    ''' Ic_Ativo.
    ''' </summary>
    Friend Shared Function _tanquesLigadosAoBicoSQL() As String
        Dim SQL As New System.Text.StringBuilder

        SQL.AppendLine("SELECT   Tanque.No_Tanque")
        SQL.AppendLine("FROM     Bico")
        SQL.AppendLine("         INNER JOIN SisTubulacao On SisTubulacao.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And SisTubulacao.Cd_SisTubulacao = Bico.Cd_SisTubulacao")
        SQL.AppendLine("         INNER JOIN Tanque On Tanque.Cd_PessoaUsuaria = Bico.Cd_PessoaUsuaria")
        SQL.AppendLine("                    And Tanque.Cd_SisTubulacao = SisTubulacao.Cd_SisTubulacao")
        SQL.AppendLine("WHERE    Bico.Cd_PessoaUsuaria = @CdPessoaUsuaria")
        SQL.AppendLine("         And Bico.Cd_Bico=@CdBico")
        SQL.AppendLine("ORDER BY Tanque.No_Tanque")

        Return SQL.ToString

    End Function

End Class
