' Builds the text lines of Bloco 1 and the 9001 line of Bloco 9 for a SPED Contribuições
' (PIS/Cofins) file, appending each pipe-delimited line to a StringBuilder the caller passes in.
' _ExisteRegistrosBloco1 asks the same data-access queries whether any rows exist, and the 1100,
' 1500 and 1900 generators read those queries and turn each row into a line. Every generator adds
' to QtLinhasBloco1 or QtLinhasBloco9 and to its own per-record counter, which are fields shared
' with the rest of the partial class. _geraRegistro1990 writes the running QtLinhasBloco1 total,
' so it has to run after every other Bloco 1 generator. _geraRegistro1900 switches the shared
' BDados connection to each branch company and then back to the matrix.
Imports System.Text
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

#Region "Propriedades"
#End Region

#Region "Bloco 1"

    ''' <summary>
    ''' Returns True as soon as any of up to three queries has rows, checking 1900, then 1100, then
    ''' 1500, and returns False only when none has any. The year and month for the 1100 and 1500
    ''' queries come from DtFinal.
    ''' </summary>
    Private Function _ExisteRegistrosBloco1(DtInicio As DateTime,
                                            DtFinal As DateTime,
                                            CumulativoLucroPresumido As Integer) As Boolean

        Dim drRegistroSped As Common.DbDataReader
        Dim oSpedCofinsDAL As ISpedCofinsDAL

        oSpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim NoAno = DtFinal.Year
        Dim NoMes = DtFinal.Month

        Try

            ' The 1900 query runs only when the company's Receita Federal tax option equals the
            ' CumulativoLucroPresumido code the caller passes in. For any other option, 1900 rows
            ' cannot make the result True.
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = CumulativoLucroPresumido Then
                drRegistroSped = oSpedCofinsDAL._registroSped1900(BDados,
                                                                  Contexto.CdPessoaUsuaria,
                                                                  DtInicio, DtFinal)
                ' Only HasRows is checked and no row is read. Each reader is closed before the
                ' next query reuses drRegistroSped.
                If drRegistroSped.HasRows Then
                    drRegistroSped.Close()
                    Return True
                End If
                drRegistroSped.Close()
            End If

            drRegistroSped = oSpedCofinsDAL._registroSpedPisCofins1100(BDados,
                                                                       Contexto.CdPessoaUsuaria,
                                                                       NoAno, NoMes)
            If drRegistroSped.HasRows Then
                drRegistroSped.Close()
                Return True
            End If
            drRegistroSped.Close()

            drRegistroSped = oSpedCofinsDAL._registroSpedPisCofins1500(BDados,
                                                                       Contexto.CdPessoaUsuaria,
                                                                       NoAno, NoMes)
            If drRegistroSped.HasRows Then
                drRegistroSped.Close()
                Return True
            End If
            drRegistroSped.Close()


        Catch ex As Exception
            ' Any failure becomes a new Exception whose message is the Bloco 1 prefix followed by
            ' the original message.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros do bloco 1; " & ex.Message)
        Finally
            ' Runs on every exit, including the early Return True paths and exceptions, so the
            ' last reader assigned is closed again. The variable stays Nothing if the first query
            ' threw before returning a reader.
            If Not drRegistroSped Is Nothing Then
                drRegistroSped.Close()
            End If
        End Try

        ' Reached only when none of the checked queries returned a row.
        Return False

    End Function

    Private Sub _geraRegistro1010(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1020(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    ''' <summary>
    ''' Reads every 1100 row for the month of DtInicio into a list. It then writes one |1100| line
    ''' per row, adding to QtLinhasBloco1 and QtRegistro1100 for each line.
    ''' </summary>
    Private Sub _geraRegistro1100(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  DtInicio As DateTime)

        Dim StrTemp As String
        Dim drRegistroSped As Common.DbDataReader
        Dim oSpedCofinsDAL As ISpedCofinsDAL

        oSpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        ' The rows are buffered here so the reader can be closed before any formatting happens.
        Dim ListRegistro1100CofinsVO As New List(Of Registro1100CofinsVO)()
        Dim NoAno = DtInicio.Year
        Dim NoMes = DtInicio.Month

        Try
            drRegistroSped = oSpedCofinsDAL._registroSpedPisCofins1100(BDados,
                                                                       Contexto.CdPessoaUsuaria,
                                                                       NoAno, NoMes)
            While drRegistroSped.Read

                Dim Registro1100CofinsVO = New Registro1100CofinsVO()

                With Registro1100CofinsVO

                    ' Every nullable column follows the same pattern: DBNull becomes 0, so a row
                    ' with all nulls still produces a line of zero values.
                    If drRegistroSped("NoAnoCredito") IsNot DBNull.Value Then
                        .NoAnoCredito = CType(drRegistroSped("NoAnoCredito"), Integer)
                    Else
                        .NoAnoCredito = 0
                    End If

                    If drRegistroSped("NoMesCredito") IsNot DBNull.Value Then
                        .NoMesCredito = CType(drRegistroSped("NoMesCredito"), Integer)
                    Else
                        .NoMesCredito = 0
                    End If

                    If drRegistroSped("VlCredito") IsNot DBNull.Value Then
                        .VlCredito = CType(drRegistroSped("VlCredito"), Decimal)
                    Else
                        .VlCredito = 0
                    End If

                    If drRegistroSped("VlCreditoExtemporaneo") IsNot DBNull.Value Then
                        .VlCreditoExtemporaneo = CType(drRegistroSped("VlCreditoExtemporaneo"), Decimal)
                    Else
                        .VlCreditoExtemporaneo = 0
                    End If

                    If drRegistroSped("VlCreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then
                        .VlCreditoDisponivelParaUtilizacao = CType(drRegistroSped("VlCreditoDisponivelParaUtilizacao"), Decimal)
                    Else
                        .VlCreditoDisponivelParaUtilizacao = 0
                    End If

                    If drRegistroSped("VlCreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoEmPeriodosAnteriores = CType(drRegistroSped("VlCreditoUtilizadoEmPeriodosAnteriores"), Decimal)
                    Else
                        .VlCreditoUtilizadoEmPeriodosAnteriores = 0
                    End If

                    If drRegistroSped("VlCreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoNessePeriodo = CType(drRegistroSped("VlCreditoUtilizadoNessePeriodo"), Decimal)
                    Else
                        .VlCreditoUtilizadoNessePeriodo = 0
                    End If

                    If drRegistroSped("VlCreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CType(drRegistroSped("VlCreditoPeriodoFuturo"), Decimal)
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If


                End With


                ListRegistro1100CofinsVO.Add(Registro1100CofinsVO)

            End While
            ' Closed before formatting. The Finally block closes it again.
            drRegistroSped.Close()

            For Each Registro1100CofinsVO As Registro1100CofinsVO In ListRegistro1100CofinsVO

                StrTemp = String.Empty
                StrTemp = StrTemp & "|1100|"
                ' Period field: the month padded to two digits followed by the year padded to
                ' four. For example, month 3 with a null year (0) gives 030000.
                StrTemp = StrTemp & Format(Registro1100CofinsVO.NoMesCredito, "00") & Format(Registro1100CofinsVO.NoAnoCredito, "0000") & "|"
                ' 01 and 101 are fixed literals written on every line, whatever the row holds.
                StrTemp = StrTemp & "01|"
                ' A bare pipe closes an empty field. This one and the later bare pipes keep the
                ' remaining values in their column positions.
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "101|"
                ' Amounts use "########0.00": always two decimals and at least one integer digit,
                ' with no grouping. The separator follows the current culture, so 1234.5 becomes
                ' 1234,50 under pt-BR and 0 becomes 0,00.
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCredito, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCreditoExtemporaneo, "########0.00") & "|"
                ' This field is computed rather than read. For example, VlCredito 100 plus
                ' VlCreditoExtemporaneo 25.5 is written as 125.50 (125,50 under pt-BR).
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCredito + Registro1100CofinsVO.VlCreditoExtemporaneo, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCreditoUtilizadoEmPeriodosAnteriores, "########0.00") & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCreditoDisponivelParaUtilizacao, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCreditoUtilizadoNessePeriodo, "########0.00") & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & Format(Registro1100CofinsVO.VlCreditoPeriodoFuturo, "########0.00") & "|"


                ' Both counters go up once per appended line. QtLinhasBloco1 later feeds the 1990
                ' total.
                QtLinhasBloco1 += 1
                QtRegistro1100 += 1
                ConteudoArquivoStringBuilder.AppendLine(StrTemp)

            Next

        Catch ex As Exception
            ' The message wraps the original one. Callers receive only this new Exception.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 1100 (Controle de Créditos Fiscais – PIS/Pasep); " & ex.Message)
        Finally
            ' Closes the reader on both success and failure. A reader left Nothing because the
            ' query threw is skipped.
            If Not drRegistroSped Is Nothing Then
                drRegistroSped.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistro1101(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1102(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1200(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1210(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1220(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1300(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    ''' <summary>
    ''' Same flow as _geraRegistro1100 but backed by the 1500 query. It reads the same column names
    ''' and writes the same field layout under |1500|, counting into QtRegistro1500.
    ''' </summary>
    Private Sub _geraRegistro1500(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  DtInicio As DateTime)

        Dim StrTemp As String
        Dim drRegistroSped As Common.DbDataReader
        Dim oSpedCofinsDAL As ISpedCofinsDAL

        oSpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim ListRegistro1500CofinsVO As New List(Of Registro1500CofinsVO)()

        Try
            ' Year and month come straight from DtInicio, as in _geraRegistro1100.
            drRegistroSped = oSpedCofinsDAL._registroSpedPisCofins1500(BDados,
                                                                       Contexto.CdPessoaUsuaria,
                                                                       DtInicio.Year, DtInicio.Month)
            While drRegistroSped.Read

                Dim Registro1500CofinsVO = New Registro1500CofinsVO()

                With Registro1500CofinsVO

                    If drRegistroSped("NoAnoCredito") IsNot DBNull.Value Then
                        .NoAnoCredito = CType(drRegistroSped("NoAnoCredito"), Integer)
                    Else
                        .NoAnoCredito = 0
                    End If

                    If drRegistroSped("NoMesCredito") IsNot DBNull.Value Then
                        .NoMesCredito = CType(drRegistroSped("NoMesCredito"), Integer)
                    Else
                        .NoMesCredito = 0
                    End If

                    If drRegistroSped("VlCredito") IsNot DBNull.Value Then
                        .VlCredito = CType(drRegistroSped("VlCredito"), Decimal)
                    Else
                        .VlCredito = 0
                    End If

                    If drRegistroSped("VlCreditoExtemporaneo") IsNot DBNull.Value Then
                        .VlCreditoExtemporaneo = CType(drRegistroSped("VlCreditoExtemporaneo"), Decimal)
                    Else
                        .VlCreditoExtemporaneo = 0
                    End If

                    If drRegistroSped("VlCreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then
                        .VlCreditoDisponivelParaUtilizacao = CType(drRegistroSped("VlCreditoDisponivelParaUtilizacao"), Decimal)
                    Else
                        .VlCreditoDisponivelParaUtilizacao = 0
                    End If

                    If drRegistroSped("VlCreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoEmPeriodosAnteriores = CType(drRegistroSped("VlCreditoUtilizadoEmPeriodosAnteriores"), Decimal)
                    Else
                        .VlCreditoUtilizadoEmPeriodosAnteriores = 0
                    End If

                    If drRegistroSped("VlCreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then
                        .VlCreditoUtilizadoNessePeriodo = CType(drRegistroSped("VlCreditoUtilizadoNessePeriodo"), Decimal)
                    Else
                        .VlCreditoUtilizadoNessePeriodo = 0
                    End If

                    If drRegistroSped("VlCreditoPeriodoFuturo") IsNot DBNull.Value Then
                        .VlCreditoPeriodoFuturo = CType(drRegistroSped("VlCreditoPeriodoFuturo"), Decimal)
                    Else
                        .VlCreditoPeriodoFuturo = 0
                    End If


                End With


                ListRegistro1500CofinsVO.Add(Registro1500CofinsVO)

            End While
            drRegistroSped.Close()

            For Each Registro1500CofinsVO As Registro1500CofinsVO In ListRegistro1500CofinsVO

                StrTemp = String.Empty
                StrTemp = StrTemp & "|1500|"
                ' Same padding as in 1100: month 12 with year 0 gives 120000.
                StrTemp = StrTemp & Format(Registro1500CofinsVO.NoMesCredito, "00") & Format(Registro1500CofinsVO.NoAnoCredito, "0000") & "|"
                StrTemp = StrTemp & "01|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "101|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCredito, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCreditoExtemporaneo, "########0.00") & "|"
                ' Derived total of credit plus extemporaneous credit. For example, 10 and 0 give
                ' 10.00.
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCredito + Registro1500CofinsVO.VlCreditoExtemporaneo, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCreditoUtilizadoEmPeriodosAnteriores, "########0.00") & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCreditoDisponivelParaUtilizacao, "########0.00") & "|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCreditoUtilizadoNessePeriodo, "########0.00") & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & "|"
                StrTemp = StrTemp & Format(Registro1500CofinsVO.VlCreditoPeriodoFuturo, "########0.00") & "|"

                ' Every 1500 line counts toward the Bloco 1 total that 1990 writes later.
                QtLinhasBloco1 += 1
                QtRegistro1500 += 1
                ConteudoArquivoStringBuilder.AppendLine(StrTemp)

            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 1500 (Controle de Créditos Fiscais – Cofins); " & ex.Message)
        Finally
            If Not drRegistroSped Is Nothing Then
                drRegistroSped.Close()
            End If
        End Try

    End Sub

    Private Sub _geraRegistro1501(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1502(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1600(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1610(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1620(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1700(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1800(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    Private Sub _geraRegistro1809(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    ''' <summary>
    ''' Collects 1900 lines from every connection in ListConexaoEmpresasBO, using each connection's
    ''' own CdPessoaUsuaria rather than the CdPessoaUsuaria parameter. It then points BDados back at
    ''' the matrix and reloads the user-company context.
    ''' </summary>
    Private Sub _geraRegistro1900(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  CdPessoaUsuaria As Int32,
                                  DtInicio As DateTime,
                                  DtFinal As DateTime)

        Dim StrTemp As String
        Dim drRegistroSped As Common.DbDataReader
        Dim oSpedCofinsDAL As ISpedCofinsDAL

        oSpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            ' One pass per company connection. Lines from all of them are appended in list order
            ' to the same builder.
            For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO

                ' Switches the shared connection to this branch. BDados must be reopened after the
                ' switch, before the query runs.
                _controlarConexaoFiliais(ConexaoBO, String.Empty)

                BDados.AbrirConexao()

                ' Rows are written as they are read, with no buffering, so the reader stays open
                ' while lines are appended.
                drRegistroSped = oSpedCofinsDAL._registroSped1900(BDados,
                                                                  ConexaoBO.CdPessoaUsuaria,
                                                                  DtInicio, DtFinal)
                While drRegistroSped.Read

                    StrTemp = String.Empty
                    StrTemp = StrTemp & "|1900|"

                    ' The CNPJ/CPF value goes through ValidarCampo.RetirarMarcadores before it is
                    ' written. The other text columns are concatenated as read.
                    StrTemp = StrTemp & ValidarCampo.RetirarMarcadores(drRegistroSped("CdCgcCpf")) & "|"
                    StrTemp = StrTemp & drRegistroSped("CdModelo") & "|"
                    StrTemp = StrTemp & drRegistroSped("CdSerie") & "|"
                    StrTemp = StrTemp & drRegistroSped("CdSubSerie") & "|"
                    StrTemp = StrTemp & drRegistroSped("CdSituacao") & "|"
                    ' VlTotal uses the same two-decimal, culture-dependent format as the 1100/1500
                    ' amounts. QtDocumentos below uses "########0", which gives a whole number
                    ' with no separators.
                    StrTemp = StrTemp & Format(drRegistroSped("VlTotal"), "########0.00") & "|"
                    StrTemp = StrTemp & Format(drRegistroSped("QtDocumentos"), "########0") & "|"
                    ' The NoCstSaida column fills both of these consecutive fields, each padded to
                    ' two digits. For example, 1 becomes 01.
                    StrTemp = StrTemp & Format(drRegistroSped("NoCstSaida"), "00") & "|"
                    StrTemp = StrTemp & Format(drRegistroSped("NoCstSaida"), "00") & "|"
                    StrTemp = StrTemp & drRegistroSped("CdCfop") & "|"
                    StrTemp = StrTemp & "|"
                    StrTemp = StrTemp & drRegistroSped("DsIdentificacaoContaContabil") & "|"

                    ' Counted per row across all connections. Three rows from two branches add 3
                    ' to both counters.
                    QtLinhasBloco1 += 1
                    QtRegistro1900 += 1
                    ConteudoArquivoStringBuilder.AppendLine(StrTemp)

                End While
                ' Each branch's reader is closed before the next connection switch. Only the last
                ' reader assigned is seen by the Finally block.
                drRegistroSped.Close()

            Next

            ' Restores the matrix connection after the loop, so code that runs after this method
            ' queries the matrix database again.
            _controlarConexaoFiliais(Nothing, DsConexaoMatriz)

            ' Reloads EmpresaUsuariaBO for the matrix user and reopens BDados. Later reads of
            ' Contexto.EmpresaUsuariaBO then reflect the matrix rather than the last branch
            ' visited.
            Contexto.ObterEmpresaUsuariaBO(ModuloSistema.Diversos, usuarioVO, Contexto.CdPessoaUsuaria)
            BDados.AbrirConexao()


        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 1900; " & ex.Message)
        Finally
            If Not drRegistroSped Is Nothing Then
                drRegistroSped.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Closing line of Bloco 1. It writes the total number of Bloco 1 lines, which includes lines
    ''' counted by every generator that ran before it.
    ''' </summary>
    Private Sub _geraRegistro1990(ByRef ConteudoArquivoStringBuilder As StringBuilder)

        Try

            Dim StrTemp As String
            ' Incremented before writing, so the total counts the 1990 line itself. If
            ' QtLinhasBloco1 is 5 on entry, the output is |1990|6|.
            QtLinhasBloco1 += 1
            QtRegistro1990 += 1
            StrTemp = String.Empty
            StrTemp = StrTemp & "|1990|"
            ' The total is concatenated as a plain integer, with no padding or formatting.
            StrTemp = StrTemp & QtLinhasBloco1 & "|"
            ConteudoArquivoStringBuilder.AppendLine(StrTemp)

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 1990; " & ex.Message)
        End Try

    End Sub

#End Region

#Region "Bloco 9"

    ''' <summary>
    ''' Writes the single opening line of Bloco 9 and counts it in QtLinhasBloco9 and
    ''' QtRegistro9001.
    ''' </summary>
    Private Sub _geraRegistro9001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            Dim StrTemp As String
            QtLinhasBloco9 += 1
            QtRegistro9001 += 1

            StrTemp = String.Empty
            StrTemp = StrTemp & "|9001|"
            ' The 0 is a fixed literal. It is never derived from any counter or query.
            StrTemp = StrTemp & "0|"

            ConteudoArquivoStringBuilder.AppendLine(StrTemp)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros9001; " & ex.Message)
        End Try
    End Sub

#End Region

End Class
