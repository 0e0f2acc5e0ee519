' Computes and stores the monthly PIS and COFINS assessment for the user company, and resets the
' record counters kept by the class. CalcularSalvarApuracaoPisCofins is the entry point. It loads
' the branch connections, runs the base-calculation preparation once per connection, restores the
' starting connection, then calls the PIS routine followed by the COFINS routine. Each of those
' two routines reads the credit carried from the prior period and sums the per-connection totals.
' It then applies the company rate, saves one assessment record, and spreads the period debit over
' the stored credits in the order the query returns them. All of them share BDados, Contexto and
' ListConexaoEmpresasBO, and switch connections through _controlarConexaoFiliais, so the order of
' switching, opening and closing connections matters.
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Partial Public Class SpedCofinsBP

    ''' <summary>
    ''' Resets every record counter and block line total held by the class to zero, grouped by block
    ''' (0, A, C, D, F, M, 1 and 9), so counts left on the instance by an earlier run do not carry
    ''' into the next one. A counter field added to the class must also be zeroed here, or it keeps
    ''' its old value between runs.
    ''' </summary>
    Private Sub LimpaRegistros()
        QtRegistro0000 = 0
        QtRegistro0001 = 0
        QtRegistro0100 = 0
        QtRegistro0110 = 0
        QtRegistro0111 = 0
        QtRegistro0140 = 0
        QtRegistro0150 = 0
        QtRegistro0190 = 0
        QtRegistro0200 = 0
        QtRegistro0205 = 0
        QtRegistro0206 = 0
        QtRegistro0208 = 0
        QtRegistro0400 = 0
        QtRegistro0450 = 0
        QtRegistro0500 = 0
        QtRegistro0600 = 0
        QtRegistro0990 = 0
        QtLinhasBloco0 = 0
        QtRegistroA001 = 0
        QtRegistroA010 = 0
        QtRegistroA100 = 0
        QtRegistroA110 = 0
        QtRegistroA111 = 0
        QtRegistroA120 = 0
        QtRegistroA170 = 0
        QtRegistroA990 = 0
        QtLinhasBlocoA = 0
        QtRegistroC001 = 0
        QtRegistroC010 = 0
        QtRegistroC100 = 0
        QtRegistroC110 = 0
        QtRegistroC111 = 0
        QtRegistroC120 = 0
        QtRegistroC170 = 0
        QtRegistroC175 = 0
        QtRegistroC180 = 0
        QtRegistroC181 = 0
        QtRegistroC185 = 0
        QtRegistroC188 = 0
        QtRegistroC190 = 0
        QtRegistroC191 = 0
        QtRegistroC195 = 0
        QtRegistroC198 = 0
        QtRegistroC199 = 0
        QtRegistroC380 = 0
        QtRegistroC381 = 0
        QtRegistroC385 = 0
        QtRegistroC395 = 0
        QtRegistroC396 = 0
        QtRegistroC400 = 0
        QtRegistroC405 = 0
        QtRegistroC481 = 0
        QtRegistroC485 = 0
        QtRegistroC489 = 0
        QtRegistroC490 = 0
        QtRegistroC491 = 0
        QtRegistroC495 = 0
        QtRegistroC499 = 0
        QtRegistroC500 = 0
        QtRegistroC501 = 0
        QtRegistroC505 = 0
        QtRegistroC509 = 0
        QtRegistroC600 = 0
        QtRegistroC601 = 0
        QtRegistroC605 = 0
        QtRegistroC609 = 0
        QtRegistroC990 = 0
        QtLinhasBlocoC = 0
        QtRegistroD001 = 0
        QtRegistroD010 = 0
        QtRegistroD100 = 0
        QtRegistroD101 = 0
        QtRegistroD105 = 0
        QtRegistroD111 = 0
        QtRegistroD190 = 0
        QtRegistroD200 = 0
        QtRegistroD201 = 0
        QtRegistroD205 = 0
        QtRegistroD209 = 0
        QtRegistroD300 = 0
        QtRegistroD309 = 0
        QtRegistroD350 = 0
        QtRegistroD359 = 0
        QtRegistroD500 = 0
        QtRegistroD501 = 0
        QtRegistroD505 = 0
        QtRegistroD509 = 0
        QtRegistroD600 = 0
        QtRegistroD601 = 0
        QtRegistroD605 = 0
        QtRegistroD609 = 0
        QtRegistroD990 = 0
        QtLinhasBlocoD = 0
        QtRegistroF001 = 0
        QtRegistroF010 = 0
        QtRegistroF100 = 0
        QtRegistroF111 = 0
        QtRegistroF120 = 0
        QtRegistroF129 = 0
        QtRegistroF130 = 0
        QtRegistroF139 = 0
        QtRegistroF150 = 0
        QtRegistroF200 = 0
        QtRegistroF205 = 0
        QtRegistroF210 = 0
        QtRegistroF211 = 0
        QtRegistroF500 = 0
        QtRegistroF509 = 0
        QtRegistroF510 = 0
        QtRegistroF519 = 0
        QtRegistroF525 = 0
        QtRegistroF550 = 0
        QtRegistroF559 = 0
        QtRegistroF560 = 0
        QtRegistroF569 = 0
        QtRegistroF600 = 0
        QtRegistroF700 = 0
        QtRegistroF800 = 0
        QtRegistroF990 = 0
        QtLinhasBlocoF = 0
        QtRegistroM001 = 0
        QtRegistroM100 = 0
        QtRegistroM105 = 0
        QtRegistroM110 = 0
        QtRegistroM200 = 0
        QtRegistroM205 = 0
        QtRegistroM210 = 0
        QtRegistroM211 = 0
        QtRegistroM220 = 0
        QtRegistroM230 = 0
        QtRegistroM300 = 0
        QtRegistroM350 = 0
        QtRegistroM400 = 0
        QtRegistroM410 = 0
        QtRegistroM500 = 0
        QtRegistroM505 = 0
        QtRegistroM510 = 0
        QtRegistroM600 = 0
        QtRegistroM605 = 0
        QtRegistroM610 = 0
        QtRegistroM611 = 0
        QtRegistroM620 = 0
        QtRegistroM630 = 0
        QtRegistroM700 = 0
        QtRegistroM800 = 0
        QtRegistroM810 = 0
        QtRegistroM990 = 0
        QtLinhasBlocoM = 0
        QtRegistro1001 = 0
        QtRegistro1100 = 0
        QtRegistro1500 = 0
        QtRegistro1300 = 0
        QtRegistro1310 = 0
        QtRegistro1320 = 0
        QtRegistro1350 = 0
        QtRegistro1360 = 0
        QtRegistro1370 = 0
        QtRegistro1900 = 0
        QtRegistro1990 = 0
        QtRegistro9001 = 0
        QtRegistro9900 = 0
        QtRegistro9990 = 0
        QtRegistro9999 = 0
        QtLinhasBloco1 = 0
        QtLinhasBloco9 = 0
    End Sub

    ''' <summary>
    ''' Passes the shared BDados and the period to the data layer. In Finally it closes whatever
    ''' reader came back, even when the call throws. It neither opens nor closes BDados, so the
    ''' caller must have the connection open and pointed at the intended company.
    ''' </summary>
    Private Sub _AtualizarCstENaturezaPisCofins(ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime)
        Dim dr As DbDataReader = Nothing
        Dim objDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Try
            dr = objDAL._atualizarCstENaturezaPisCofins(BDados, CdPessoaUsuaria, DtInicio, DtFinal)
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same shape as the routine above. It hands the company code, the period and
    ''' NaoCumulativoLucroReal to the data layer through BDados and closes the returned reader.
    ''' CalcularSalvarApuracaoPisCofins calls it once per branch connection, after switching and
    ''' opening BDados for that entry.
    ''' </summary>
    Private Sub _PrepararBaseCalculoPisECofins(ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal NaoCumulativoLucroReal As Integer)

        Dim dr As DbDataReader = Nothing
        Dim objDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()

        Try
            dr = objDAL._prepararBaseCalculoPisECofins(BDados, CdPessoaUsuaria, DtInicio, DtFinal, NaoCumulativoLucroReal)
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds and saves the PIS assessment for the month that starts at DtInicio. Base amounts are
    ''' summed over every entry in ListConexaoEmpresasBO. The prior credit, the saved record and the
    ''' credit updates all use Contexto.CdPessoaUsuaria, so branch figures roll up into the user
    ''' company's single assessment.
    ''' </summary>
    Private Sub _SalvarApuracaoPis(ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal IcExportarNotaConsumo As Boolean)
        Dim objDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As DbDataReader = Nothing

        ' These Decimal locals start at zero, and the loop below relies on that as the starting
        ' value of each running sum.
        Dim VlOperacoesSemIncidencia As Decimal
        Dim VlOperacoesMonofasicas As Decimal
        Dim VlBCCreditoOperacoesPropriasComercializacao As Decimal
        Dim VlCreditoOperacoesPropriasComercializacao As Decimal
        Dim VlBCCreditoOperacoesPropriasDespesa As Decimal
        Dim VlCreditoOperacoesPropriasDespesa As Decimal
        Dim VlBcDebitoOperacoesProprias As Decimal
        Dim VlDebitoOperacoesProprias As Decimal
        Dim VlTotalCreditoOperacoesProprias As Decimal
        Dim VlSaldoApurado As Decimal
        Dim VlCreditoPeriodoAnterior As Decimal

        Try
            BDados.AbrirConexao()
            'Obter saldo apurado no mês anterior
            dr = objDAL._ObterCreditoPeriodoAnteriorApuracaoPis(BDados, Contexto.CdPessoaUsuaria, DtInicio.Year, DtInicio.Month)
            ' The carried credit stays zero when the query returns no row; if there are several
            ' rows, the last one read wins.
            While dr.Read()
                VlCreditoPeriodoAnterior = dr("VlCreditoPeriodoAnterior")
            End While
            If Not dr Is Nothing Then
                dr.Close()
            End If

            Dim ConexaoEmpresas As ConexaoBO
            ' Each entry is handled in turn: the connection is switched, opened, queried with that
            ' entry's company code and closed again. Only one branch connection is open at a time,
            ' and the five sums accumulate across all entries.
            For Each ConexaoEmpresas In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoEmpresas, String.Empty)
                BDados.AbrirConexao()
                dr = objDAL._ObterApuracaoPIS(BDados, ConexaoEmpresas.CdPessoaUsuaria, DtInicio, DtFinal, IcExportarNotaConsumo)

                While dr.Read()
                    VlOperacoesSemIncidencia = VlOperacoesSemIncidencia + CDec(dr("VlOperacoesSemIncidencia"))
                    VlOperacoesMonofasicas = VlOperacoesMonofasicas + CDec(dr("VlOperacoesMonofasicas"))
                    VlBCCreditoOperacoesPropriasComercializacao = VlBCCreditoOperacoesPropriasComercializacao + CDec(dr("VlBCCreditoOperacoesPropriasComercializacao"))
                    VlBCCreditoOperacoesPropriasDespesa = VlBCCreditoOperacoesPropriasDespesa + CDec(dr("VlBCCreditoOperacoesPropriasDespesa"))
                    VlBcDebitoOperacoesProprias = VlBcDebitoOperacoesProprias + CDec(dr("VlBcDebitoOperacoesProprias"))
                End While
                If Not dr Is Nothing Then
                    dr.Close()
                End If
                BDados.FecharConexao()
            Next
            ' After the loop, switches back using DsConexaoMatriz. The assessment record and the
            ' credit updates below go through whatever connection this leaves on BDados.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)

            ' TxPis is used as a percentage: each base is multiplied by it, divided by 100 and
            ' rounded to cents with midpoints away from zero. For example, a base of 1000.00 at a
            ' rate of 1.65 gives 16.50, and a product of 0.125 would become 0.13 rather than 0.12.
            VlDebitoOperacoesProprias = Math.Round(VlBcDebitoOperacoesProprias * Contexto.EmpresaUsuariaBO.TxPis / 100, 2, MidpointRounding.AwayFromZero)
            VlCreditoOperacoesPropriasComercializacao = Math.Round(VlBCCreditoOperacoesPropriasComercializacao * Contexto.EmpresaUsuariaBO.TxPis / 100, 2, MidpointRounding.AwayFromZero)
            VlCreditoOperacoesPropriasDespesa = Math.Round(VlBCCreditoOperacoesPropriasDespesa * Contexto.EmpresaUsuariaBO.TxPis / 100, 2, MidpointRounding.AwayFromZero)

            ' Total credit is the two computed credits plus the credit carried from the prior
            ' period. The balance is that total minus the debit: a positive balance means credit
            ' left over, and a negative one means tax to pay.
            VlTotalCreditoOperacoesProprias = (VlCreditoOperacoesPropriasComercializacao + VlCreditoOperacoesPropriasDespesa + VlCreditoPeriodoAnterior)
            VlSaldoApurado = VlTotalCreditoOperacoesProprias - VlDebitoOperacoesProprias

            BDados.AbrirConexao()
            Dim objApuracaoPis As New ApuracaoPISBO(BDados)
            With objApuracaoPis
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                .NoAno = DtInicio.Year
                .NoMes = DtInicio.Month
                .VlCreditoPeriodoAnterior = VlCreditoPeriodoAnterior
                .VlOperacoesSemIncidencia = VlOperacoesSemIncidencia
                .VlOperacoesMonofasicas = VlOperacoesMonofasicas
                .VlBCCreditoOperacoesPropriasComercializacao = VlBCCreditoOperacoesPropriasComercializacao
                .VlCreditoOperacoesPropriasComercializacao = VlCreditoOperacoesPropriasComercializacao
                .VlBCCreditoOperacoesPropriasDespesa = VlBCCreditoOperacoesPropriasDespesa
                .VlCreditoOperacoesPropriasDespesa = VlCreditoOperacoesPropriasDespesa
                .VlBcDebitoOperacoesProprias = VlBcDebitoOperacoesProprias
                .VlDebitoOperacoesProprias = VlDebitoOperacoesProprias
                ' Either exactly one of VlCreditoPeriodoFuturo and VlARecolher is non-zero, or
                ' both are zero. Example: credits of 30.00 and 20.00 plus a prior 10.00 give
                ' 60.00; against a debit of 80.00 the balance is -20.00, so 20.00 is to be paid
                ' and nothing carries forward. Math.Round with two arguments rounds half to even,
                ' unlike the rounding above.
                If VlSaldoApurado > 0 Then
                    .VlCreditoPeriodoFuturo = Math.Round(VlSaldoApurado, 2)
                    .VlARecolher = 0
                ElseIf VlSaldoApurado < 0 Then
                    .VlARecolher = Math.Round(VlSaldoApurado * -1, 2)
                    .VlCreditoPeriodoFuturo = 0
                ElseIf VlSaldoApurado = 0 Then
                    .VlARecolher = 0
                    .VlCreditoPeriodoFuturo = 0
                End If
                ' IcSincronizado is set to False on every save, before _salvar writes the record
                ' through the open BDados.
                .IcSincronizado = False
                ._salvar()
            End With
            ' Obter créditos de pis do período

            dr = objDAL._ConsultaCreditoPIS(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
            ' PIS credit rows are loaded into Registro1100CofinsVO objects, the same type the
            ' COFINS routine uses. Each null column becomes zero, so the allocation below always
            ' compares plain numbers.
            Dim objRegistro1100CofinsVO As Registro1100CofinsVO
            Dim lista As New List(Of Registro1100CofinsVO)

            While dr.Read()
                objRegistro1100CofinsVO = New Registro1100CofinsVO
                With objRegistro1100CofinsVO
                    If (dr("No_AnoCredito") IsNot DBNull.Value) Then
                        .NoAnoCredito = dr("No_AnoCredito")
                    Else
                        .NoAnoCredito = 0
                    End If
                    If (dr("No_MesCredito") IsNot DBNull.Value) Then
                        .NoMesCredito = dr("No_MesCredito")
                    Else
                        .NoMesCredito = 0
                    End If
                    If (dr("Vl_Credito") IsNot DBNull.Value) Then
                        .VlCredito = dr("Vl_Credito")
                    Else
                        .VlCredito = 0
                    End If
                    If (dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value) Then
                        .VlCreditoExtemporaneo = dr("Vl_CreditoExtemporaneo")
                    Else
                        .VlCreditoExtemporaneo = 0
                    End If
                    If (dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value) Then
                        .VlCreditoUtilizadoEmPeriodosAnteriores = dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")
                    Else
                        .VlCreditoUtilizadoEmPeriodosAnteriores = 0
                    End If
                    If (dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value) Then
                        .VlCreditoDisponivelParaUtilizacao = dr("Vl_CreditoDisponivelParaUtilizacao")
                    Else
                        .VlCreditoDisponivelParaUtilizacao = 0
                    End If
                    If (dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value) Then
                        .VlCreditoUtilizadoNessePeriodo = dr("Vl_CreditoUtilizadoNessePeriodo")
                    Else
                        .VlCreditoUtilizadoNessePeriodo = 0
                    End If
                    If (dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value) Then
                        .VlCreditoPeriodoFuturo = dr("Vl_CreditoPeriodoFuturo")
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                End With
                ' The list keeps the query's row order, and that order decides which credits are
                ' used first.
                lista.Add(objRegistro1100CofinsVO)
            End While
            If Not dr Is Nothing Then
                dr.Close()
            End If

            ' SaldoACredito starts at the period debit, not at the balance computed above, and
            ' shrinks by each credit used. Example with a debit of 100.00 and available credits of
            ' 70.00 then 50.00: the first gives used 70.00 and future 0; the second gives used
            ' 30.00 and future 20.00. Any later credit gets used 0 and carries forward its whole
            ' available amount.
            Dim SaldoACredito As Decimal = VlDebitoOperacoesProprias
            Dim VlCreditoUtilizadoNessePeriodo As Decimal
            Dim VlCreditoPeriodoFuturo As Decimal
            For Each objCredito In lista
                If SaldoACredito = 0 Then
                    VlCreditoUtilizadoNessePeriodo = 0
                    VlCreditoPeriodoFuturo = objCredito.VlCreditoDisponivelParaUtilizacao
                Else
                    ' When the credit covers the remaining debit, it absorbs all of that debit and
                    ' keeps the rest for the future. Otherwise the credit is used in full and none
                    ' of it carries forward.
                    If objCredito.VlCreditoDisponivelParaUtilizacao >= SaldoACredito Then
                        VlCreditoUtilizadoNessePeriodo = SaldoACredito
                        VlCreditoPeriodoFuturo = objCredito.VlCreditoDisponivelParaUtilizacao - SaldoACredito
                    ElseIf objCredito.VlCreditoDisponivelParaUtilizacao < SaldoACredito Then
                        VlCreditoUtilizadoNessePeriodo = objCredito.VlCreditoDisponivelParaUtilizacao
                        VlCreditoPeriodoFuturo = 0
                    End If
                End If
                ' Every credit row is written back, including rows left untouched once the debit
                ' is used up. The keys are the current period's year and month plus the credit's
                ' own origin year and month.
                SaldoACredito = SaldoACredito - VlCreditoUtilizadoNessePeriodo
                dr = objDAL._atualizarCreditoPis(BDados, Contexto.CdPessoaUsuaria, VlCreditoUtilizadoNessePeriodo, VlCreditoPeriodoFuturo, DtInicio.Year, DtInicio.Month, objCredito.NoAnoCredito, objCredito.NoMesCredito)
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            Next

            ' Runs after all credit rows are updated, for the period identified by DtInicio.
            objDAL._atualizarApuracaoPis(BDados, Contexto.CdPessoaUsuaria, DtInicio)
            If Not dr Is Nothing Then
                dr.Close()
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The shared connection is closed on every exit path, including when an exception is
            ' rethrown.
            If Not dr Is Nothing Then
                dr.Close()
            End If
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the PIS routine, using the COFINS queries, ApuracaoCofinsBO and TxCofins. Any change
    ''' to how amounts are summed, rounded or allocated there needs the same change here so the two
    ''' assessments stay consistent.
    ''' </summary>
    Private Sub _SalvarApuracaoCofins(ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal IcExportarNotaConsumo As Boolean)
        Dim objDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As DbDataReader = Nothing

        Dim VlOperacoesSemIncidencia As Decimal
        Dim VlOperacoesMonofasicas As Decimal
        Dim VlBCCreditoOperacoesPropriasComercializacao As Decimal
        Dim VlCreditoOperacoesPropriasComercializacao As Decimal
        Dim VlBCCreditoOperacoesPropriasDespesa As Decimal
        Dim VlCreditoOperacoesPropriasDespesa As Decimal
        Dim VlBcDebitoOperacoesProprias As Decimal
        Dim VlDebitoOperacoesProprias As Decimal
        Dim VlTotalCreditoOperacoesProprias As Decimal
        Dim VlSaldoApurado As Decimal
        Dim VlCreditoPeriodoAnterior As Decimal

        Try
            BDados.AbrirConexao()
            'Obter saldo apurado no mês anterior
            dr = objDAL._ObterCreditoPeriodoAnteriorApuracaoCofins(BDados, Contexto.CdPessoaUsuaria, DtInicio.Year, DtInicio.Month)
            ' With no row, the carried COFINS credit stays zero; with several rows, the last one
            ' read wins.
            While dr.Read()
                VlCreditoPeriodoAnterior = dr("VlCreditoPeriodoAnterior")
            End While
            If Not dr Is Nothing Then
                dr.Close()
            End If

            Dim ConexaoEmpresas As ConexaoBO
            ' Sums the COFINS bases over every branch connection, opening and closing BDados
            ' around each query.
            For Each ConexaoEmpresas In ListConexaoEmpresasBO
                _controlarConexaoFiliais(ConexaoEmpresas, String.Empty)
                BDados.AbrirConexao()
                dr = objDAL._ObterApuracaoCofins(BDados, ConexaoEmpresas.CdPessoaUsuaria, DtInicio, DtFinal, IcExportarNotaConsumo)

                While dr.Read()
                    VlOperacoesSemIncidencia = VlOperacoesSemIncidencia + CDec(dr("VlOperacoesSemIncidencia"))
                    VlOperacoesMonofasicas = VlOperacoesMonofasicas + CDec(dr("VlOperacoesMonofasicas"))
                    VlBCCreditoOperacoesPropriasComercializacao = VlBCCreditoOperacoesPropriasComercializacao + CDec(dr("VlBCCreditoOperacoesPropriasComercializacao"))
                    VlBCCreditoOperacoesPropriasDespesa = VlBCCreditoOperacoesPropriasDespesa + CDec(dr("VlBCCreditoOperacoesPropriasDespesa"))
                    VlBcDebitoOperacoesProprias = VlBcDebitoOperacoesProprias + CDec(dr("VlBcDebitoOperacoesProprias"))
                End While
                If Not dr Is Nothing Then
                    dr.Close()
                End If
                BDados.FecharConexao()
            Next
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)

            ' Same rounding to cents with midpoints away from zero, but with TxCofins: a base of
            ' 1000.00 at 7.60 gives a debit of 76.00.
            VlDebitoOperacoesProprias = Math.Round(VlBcDebitoOperacoesProprias * Contexto.EmpresaUsuariaBO.TxCofins / 100, 2, MidpointRounding.AwayFromZero)
            VlCreditoOperacoesPropriasComercializacao = Math.Round(VlBCCreditoOperacoesPropriasComercializacao * Contexto.EmpresaUsuariaBO.TxCofins / 100, 2, MidpointRounding.AwayFromZero)
            VlCreditoOperacoesPropriasDespesa = Math.Round(VlBCCreditoOperacoesPropriasDespesa * Contexto.EmpresaUsuariaBO.TxCofins / 100, 2, MidpointRounding.AwayFromZero)

            VlTotalCreditoOperacoesProprias = (VlCreditoOperacoesPropriasComercializacao + VlCreditoOperacoesPropriasDespesa + VlCreditoPeriodoAnterior)
            VlSaldoApurado = VlTotalCreditoOperacoesProprias - VlDebitoOperacoesProprias

            BDados.AbrirConexao()

            Dim objApuracaoCofins As New ApuracaoCofinsBO(BDados)
            With objApuracaoCofins
                .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                .NoAno = DtInicio.Year
                .NoMes = DtInicio.Month
                .VlCreditoPeriodoAnterior = VlCreditoPeriodoAnterior
                .VlOperacoesSemIncidencia = VlOperacoesSemIncidencia
                .VlOperacoesMonofasicas = VlOperacoesMonofasicas
                .VlBCCreditoOperacoesPropriasComercializacao = VlBCCreditoOperacoesPropriasComercializacao
                .VlCreditoOperacoesPropriasComercializacao = VlCreditoOperacoesPropriasComercializacao
                .VlBCCreditoOperacoesPropriasDespesa = VlBCCreditoOperacoesPropriasDespesa
                .VlCreditoOperacoesPropriasDespesa = VlCreditoOperacoesPropriasDespesa
                .VlBcDebitoOperacoesProprias = VlBcDebitoOperacoesProprias
                .VlDebitoOperacoesProprias = VlDebitoOperacoesProprias
                ' Example: credits of 50.00 and 26.00 plus a prior 4.00 give 80.00. Against a
                ' debit of 76.00, 4.00 carries forward and nothing is to be paid.
                If VlSaldoApurado > 0 Then
                    .VlCreditoPeriodoFuturo = Math.Round(VlSaldoApurado, 2)
                    .VlARecolher = 0
                ElseIf VlSaldoApurado < 0 Then
                    .VlARecolher = Math.Round(VlSaldoApurado * -1, 2)
                    .VlCreditoPeriodoFuturo = 0
                ElseIf VlSaldoApurado = 0 Then
                    .VlARecolher = 0
                    .VlCreditoPeriodoFuturo = 0
                End If
                .IcSincronizado = False
                ._salvar()
            End With
            ' Obter créditos de cofins do período

            dr = objDAL._ConsultaCreditoCofins(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
            ' COFINS credit rows, with nulls mapped to zero and kept in query order.
            Dim objRegistro1100CofinsVO As Registro1100CofinsVO
            Dim lista As New List(Of Registro1100CofinsVO)

            While dr.Read()
                objRegistro1100CofinsVO = New Registro1100CofinsVO
                With objRegistro1100CofinsVO
                    If (dr("No_AnoCredito") IsNot DBNull.Value) Then
                        .NoAnoCredito = dr("No_AnoCredito")
                    Else
                        .NoAnoCredito = 0
                    End If
                    If (dr("No_MesCredito") IsNot DBNull.Value) Then
                        .NoMesCredito = dr("No_MesCredito")
                    Else
                        .NoMesCredito = 0
                    End If
                    If (dr("Vl_Credito") IsNot DBNull.Value) Then
                        .VlCredito = dr("Vl_Credito")
                    Else
                        .VlCredito = 0
                    End If
                    If (dr("Vl_CreditoExtemporaneo") IsNot DBNull.Value) Then
                        .VlCreditoExtemporaneo = dr("Vl_CreditoExtemporaneo")
                    Else
                        .VlCreditoExtemporaneo = 0
                    End If
                    If (dr("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value) Then
                        .VlCreditoUtilizadoEmPeriodosAnteriores = dr("Vl_CreditoUtilizadoEmPeriodosAnteriores")
                    Else
                        .VlCreditoUtilizadoEmPeriodosAnteriores = 0
                    End If
                    If (dr("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value) Then
                        .VlCreditoDisponivelParaUtilizacao = dr("Vl_CreditoDisponivelParaUtilizacao")
                    Else
                        .VlCreditoDisponivelParaUtilizacao = 0
                    End If
                    If (dr("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value) Then
                        .VlCreditoUtilizadoNessePeriodo = dr("Vl_CreditoUtilizadoNessePeriodo")
                    Else
                        .VlCreditoUtilizadoNessePeriodo = 0
                    End If
                    If (dr("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value) Then
                        .VlCreditoPeriodoFuturo = dr("Vl_CreditoPeriodoFuturo")
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If
                End With
                lista.Add(objRegistro1100CofinsVO)
            End While
            If Not dr Is Nothing Then
                dr.Close()
            End If

            ' The debit is spread over the credits in list order. With a debit of 76.00 and one
            ' credit of 100.00 available, 76.00 is used and 24.00 carries forward. With an empty
            ' list, no credit row is updated.
            Dim SaldoACredito As Decimal = VlDebitoOperacoesProprias
            Dim VlCreditoUtilizadoNessePeriodo As Decimal
            Dim VlCreditoPeriodoFuturo As Decimal
            For Each objCredito In lista
                If SaldoACredito = 0 Then
                    VlCreditoUtilizadoNessePeriodo = 0
                    VlCreditoPeriodoFuturo = objCredito.VlCreditoDisponivelParaUtilizacao
                Else
                    If objCredito.VlCreditoDisponivelParaUtilizacao >= SaldoACredito Then
                        VlCreditoUtilizadoNessePeriodo = SaldoACredito
                        VlCreditoPeriodoFuturo = objCredito.VlCreditoDisponivelParaUtilizacao - SaldoACredito
                    ElseIf objCredito.VlCreditoDisponivelParaUtilizacao < SaldoACredito Then
                        VlCreditoUtilizadoNessePeriodo = objCredito.VlCreditoDisponivelParaUtilizacao
                        VlCreditoPeriodoFuturo = 0
                    End If
                End If
                SaldoACredito = SaldoACredito - VlCreditoUtilizadoNessePeriodo
                ' Each COFINS credit is written back with the current year and month and the
                ' credit's origin year and month, whether or not any of it was used.
                dr = objDAL._atualizarCreditoCofins(BDados, Contexto.CdPessoaUsuaria, VlCreditoUtilizadoNessePeriodo, VlCreditoPeriodoFuturo, DtInicio.Year, DtInicio.Month, objCredito.NoAnoCredito, objCredito.NoMesCredito)
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            Next

            ' Called only after every COFINS credit row has been updated.
            objDAL._atualizarApuracaoCofins(BDados, Contexto.CdPessoaUsuaria, DtInicio)
            If Not dr Is Nothing Then
                dr.Close()
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for the assessment of the month that contains DtFinal. If ObterConexoesFiliais
    ''' reports failure, it shows a system-modal error box, sets CanceladoExportacao and returns
    ''' False. Otherwise it returns True once both assessments are saved; any exception from them
    ''' propagates to the caller.
    ''' </summary>
    Public Function CalcularSalvarApuracaoPisCofins(ByVal DtFinal As DateTime) As Boolean

        ' DtInicio is the first day of DtFinal's month, so the period runs from that day through
        ' DtFinal.
        Dim DtInicio As DateTime = PrimeiroUltimoDiaDoMes.ObterPrimeiroDiaDoMes.PrimeiroDiaMes(DtFinal)
        Dim ExportarNotaConsumo As Boolean = Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins
        ' Captures the current connection string before the branch list is loaded, so it can be
        ' restored after the preparation loop.
        Dim ConexaoTemp As String = BDados.Conexao.ConnectionString
        If ObterConexoesFiliais(Contexto.EmpresaUsuariaBO.CdCgcCpf) = False Then
            MsgBox("Erro na conexão com banco de dados. ", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "Erro de conexão")
            CanceladoExportacao = True
            Return False
        End If

        ' Preparation finishes for every connection before either assessment starts. Each entry
        ' gets its own switch, open and close of BDados.
        For Each ConexaoEmpresas As ConexaoBO In ListConexaoEmpresasBO
            _controlarConexaoFiliais(ConexaoEmpresas, String.Empty)
            BDados.AbrirConexao()
            ' The Finally closes the branch connection even if preparation throws.
            Try
                _PrepararBaseCalculoPisECofins(ConexaoEmpresas.CdPessoaUsuaria, DtInicio, DtFinal, 3)
            Finally
                BDados.FecharConexao()
            End Try
        Next

        ' Restores the starting connection before the assessments; each assessment opens BDados
        ' itself.
        _controlarConexaoFiliais(Nothing, ConexaoTemp)

        ' PIS is saved before COFINS. Each routine opens and closes its own connections and
        ' switches back through DsConexaoMatriz when its branch loop ends.
        _SalvarApuracaoPis(DtInicio, DtFinal, ExportarNotaConsumo)
        _SalvarApuracaoCofins(DtInicio, DtFinal, ExportarNotaConsumo)

        Return True

    End Function

End Class
