' Writes the block 1 lines of a SPED Fiscal text file for records 1250, 1255, 1300 and 1310, and
' checks whether the 1300, 1350 and 1600 queries return any rows. Each method gets a data-access
' object from FabricaDeDados, opens a DbDataReader on BDados filtered by Contexto.CdPessoaUsuaria,
' and builds pipe-delimited lines in the shared StringBuilder. Each line written adds one to the
' shared QtLinhasBloco1 total and to the counter for its record type. The 1300 generator calls the
' 1310 generator after each of its own lines, and the 1310 generator may call the 1320 generator,
' so child lines follow their parent line in the file. Errors are rethrown as a new Exception
' whose message names the record and ends with the original message.
Imports System.Text
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Emits one 1250 line per row of the 1250 query for the period; only the restitution and
    ''' complement ICMS ST values come from the row, and the other three value fields are written as
    ''' fixed zeros.
    ''' </summary>
    Private Sub _geraRegistro1250Ate2020(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicial As Date, DtFinal As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            ' The query is filtered by the user's company and the date range; an empty result
            ' writes no 1250 line at all.
            dr = fabrica._registroSped1250Ate2020(BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal)

            While dr.Read()

                Linha = String.Empty

                ' Field order is REG, VL_SLD_CRED, restitution value, VL_SLD_DEV_ANT, complement
                ' value, VL_OUTROS, and each field is followed by a pipe.
                Linha &= "|1250|" 'REG
                Linha &= "0,00|" ''VL_SLD_CRED --Não será utilizado

                ' A NULL column becomes a zero in the same comma-decimal form as the fixed fields,
                ' so the line always has all six fields; a value of 12.5 goes through the mask
                ' "###########0.00" and is written with two decimals and at least one integer
                ' digit.
                If dr("VL_ICMS_ST_REST") IsNot DBNull.Value Then
                    Linha &= Format(dr("VL_ICMS_ST_REST"), "###########0.00") & "|"
                Else
                    Linha &= "0,00|"
                End If

                Linha &= "0,00|" ''VL_SLD_DEV_ANT --Não será utilizado

                If dr("VL_ICMS_ST_COMPL") IsNot DBNull.Value Then
                    Linha &= Format(dr("VL_ICMS_ST_COMPL"), "###########0.00") & "|"
                Else
                    Linha &= "0,00|"
                End If

                Linha &= "0,00|" ''VL_OUTROS --Não será utilizado

                ' AppendLine ends the line with a newline, so each record sits on its own line of
                ' the file.
                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' These counters belong to the class and accumulate across all generator calls, so
                ' they count every block 1 line and every 1250 line written so far.
                QtLinhasBloco1 += 1
                QtRegistro1250 += 1

            End While
        Catch ex As Exception
            ' The original exception is not kept as InnerException; only its message text is
            ' carried into the new one.
            Throw New Exception("Houve erro ao gerar o registro 1250 (Informações de saldo ICMS); " & ex.Message)
        Finally
            ' The reader is closed whether the loop completes or fails.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Produces exactly the same 1250 layout as _geraRegistro1250Ate2020; the two methods differ
    ''' only in which DAL query supplies the rows.
    ''' </summary>
    Private Sub _geraRegistro1250(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicial As Date, DtFinal As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            dr = fabrica._registroSped1250(BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal)

            While dr.Read()

                Linha = String.Empty

                Linha &= "|1250|" 'REG
                Linha &= "0,00|"  'vl_sld_cred

                If dr("VL_ICMS_ST_REST") IsNot DBNull.Value Then
                    Linha &= Format(dr("VL_ICMS_ST_REST"), "###########0.00") & "|"
                Else
                    Linha &= "0,00|"
                End If

                Linha &= "0,00|" 'vl_sld_dev_ant

                If dr("VL_ICMS_ST_COMPL") IsNot DBNull.Value Then
                    Linha &= Format(dr("VL_ICMS_ST_COMPL"), "###########0.00") & "|"
                Else
                    Linha &= "0,00|"
                End If

                Linha &= "0,00|"  'vl_outros

                ConteudoArquivoStringBuilder.AppendLine(Linha)

                QtLinhasBloco1 += 1
                QtRegistro1250 += 1

            End While
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar o registro 1250 (Informações de saldo ICMS); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Emits one 1255 line per row, and the motive code decides which of the two unit-value fields
    ''' gets a real value.
    ''' </summary>
    Private Sub _geraRegistro1255Ate2020(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicial As Date, DtFinal As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            dr = fabrica._registroSped1255Ate2020(BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal)

            While dr.Read()

                Linha = String.Empty

                Linha &= "|1255|" 'REG
                ' The motive code is concatenated as read, with no formatting or null handling.
                Linha &= dr("COD_MOT_REST_COMPL") & "|"

                ''VL_SLD_CRED_TOT --Não será utilizado
                Linha &= "0,00|"

                ' Only motive MG100 fills the unit restitution value; for any other code the field
                ' is zero.
                If dr("COD_MOT_REST_COMPL") = "MG100" Then
                    Linha &= Format(dr("VL_UNIT_ICMS_ST_CONV_REST"), "###########0.00") & "|"
                Else
                    ''VL_UNIT_ICMS_ST_CONV_REST
                    Linha &= "0,00|"
                End If

                ''VL_SLD_CRED_TOT --Não será utilizado
                Linha &= "0,00|"

                ' Only motive MG300 fills the unit complement value, so a row has at most one
                ' nonzero unit value; any code other than MG100 or MG300 writes zeros in both.
                If dr("COD_MOT_REST_COMPL") = "MG300" Then
                    Linha &= Format(dr("VL_UNIT_ICMS_ST_CONV_COMPL"), "###########0.00") & "|"
                Else
                    ''VL_UNIT_ICMS_ST_CONV_REST
                    Linha &= "0,00|"
                End If

                Linha &= "0,00|" ''VL_SLD_DEV_ANT_ST --Não será utilizado

                ConteudoArquivoStringBuilder.AppendLine(Linha)

                QtLinhasBloco1 += 1
                QtRegistro1255 += 1

            End While
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros 1255 (Informações de saldo ICMS por motivo); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same 1255 layout and MG100/MG300 rules as _geraRegistro1255Ate2020, but the rows come from
    ''' the other DAL query.
    ''' </summary>
    Private Sub _geraRegistro1255(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicial As Date, DtFinal As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            dr = fabrica._registroSped1255(BDados, Contexto.CdPessoaUsuaria, DtInicial, DtFinal)

            While dr.Read()

                Linha = String.Empty

                Linha &= "|1255|" 'REG
                Linha &= dr("COD_MOT_REST_COMPL") & "|"  'COD_MOT_REST_COMPL
                Linha &= "0,00|"          'VL_SLD_CRED_TOT --Não será utilizado

                If dr("COD_MOT_REST_COMPL") = "MG100" Then
                    Linha &= Format(dr("VL_UNIT_ICMS_ST_CONV_REST"), "###########0.00") & "|"
                Else
                    'VL_UNIT_ICMS_ST_CONV_REST
                    Linha &= "0,00|"
                End If
                Linha &= "0,00|"        'VL_SLD_CRED_TOT_COMPL 'VL_SLD_CRED_TOT --Não será utilizado

                If dr("COD_MOT_REST_COMPL") = "MG300" Then
                    Linha &= Format(dr("VL_UNIT_ICMS_ST_CONV_COMPL"), "###########0.00") & "|"
                Else
                    'VL_UNIT_ICMS_ST_CONV_REST
                    Linha &= "0,00|"
                End If
                Linha &= "0,00|"       'VL_SLD_DEV_ANT_ST --Não será utilizado

                ConteudoArquivoStringBuilder.AppendLine(Linha)

                QtLinhasBloco1 += 1
                QtRegistro1255 += 1

            End While
        Catch ex As Exception
            Throw New Exception("Houve erro ao gerar os registros 1255 (Informações de saldo ICMS por motivo); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the 1300 query for the period returns at least one row, which a caller can
    ''' use to decide whether to generate the 1300 lines.
    ''' </summary>
    Private Function _existeRegistro1300(DtInicio As Date, DtFinal As Date) As Boolean
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim existe As Boolean

        Try
            dr = fabrica._registroSped1300(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            ' HasRows tells whether rows exist without reading any, and the reader is then closed
            ' in Finally.
            existe = dr.HasRows

        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registros 1300 (Movimentação diária de combustível); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return existe
    End Function

    ''' <summary>
    ''' Unlike the other checks, the 1350 query takes no dates and is filtered only by the user's
    ''' company.
    ''' </summary>
    Private Function _existeRegistro1350() As Boolean
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim existe As Boolean

        Try
            dr = fabrica._registroSped1350(BDados, Contexto.CdPessoaUsuaria)

            existe = dr.HasRows

        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registros 1350 (Bombas de combustível); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return existe
    End Function

    ''' <summary>
    ''' Same existence test as the 1300 check, run against the 1600 query for the period.
    ''' </summary>
    Private Function _existeRegistro1600(DtInicio As Date, DtFinal As Date) As Boolean
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dr As DbDataReader = Nothing
        Dim existe As Boolean

        Try
            dr = fabrica._registroSped1600(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            existe = dr.HasRows

        Catch ex As Exception
            Throw New Exception("Houve erro ao verificar se existe registros 1600 (Operações com cartão de credito); " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return existe
    End Function

    ''' <summary>
    ''' Emits one 1300 line per product and day, derives the daily balance fields from the opening,
    ''' received, sold, physical and book quantities, and after each line generates that product's
    ''' 1310 lines for the same day.
    ''' </summary>
    Private Sub _geraRegistro1300(ByRef ConteudoArquivoStringBuilder As StringBuilder, DtInicio As Date, DtFinal As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        ' All rows are first copied into this list so the reader can be closed before any nested
        ' 1310 query is run.
        Dim dadosVO As New List(Of Registro1300VO)
        Dim Dia As Date = Nothing
        Dim CdProduto As Integer

        Dim QtTotEstAbertura, QtTotVolumeRec, QtVolEst, QtVendaEst, QtEstDia, QtEstEsc, QtEstFech As Decimal

        Dim QtEstEscDia As Decimal

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            dr = fabrica._registroSped1300(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            While dr.Read()

                Dim registro As New Registro1300VO

                With registro
                    ' A NULL date becomes New Date (DateTime.MinValue), and Dia and CdProduto are
                    ' kept up to date so the error message can name the row that failed.
                    If dr("DtLmc") IsNot DBNull.Value Then
                        .DtLmc = dr("DtLmc")
                        Dia = dr("DtLmc")
                    Else
                        .DtLmc = New Date
                        Dia = New Date
                    End If

                    If dr("CdProduto") IsNot DBNull.Value Then
                        .CdProduto = dr("CdProduto")
                        CdProduto = dr("CdProduto")
                    Else
                        .CdProduto = 0
                        CdProduto = 0
                    End If

                    If dr("QtTotEstAbertura") IsNot DBNull.Value Then
                        .QtTotEstAbertura = dr("QtTotEstAbertura")
                    Else
                        .QtTotEstAbertura = 0
                    End If

                    If dr("QtTotVolumeRec") IsNot DBNull.Value Then
                        .QtTotVolumeRec = dr("QtTotVolumeRec")
                    Else
                        .QtTotVolumeRec = 0
                    End If

                    If dr("QtEstoqueFechamento") IsNot DBNull.Value Then
                        .QtEstoqueFechamento = dr("QtEstoqueFechamento")
                    Else
                        .QtEstoqueFechamento = 0
                    End If

                    If dr("QtEstoqueEscritural") IsNot DBNull.Value Then
                        .QtEstoqueEscritural = dr("QtEstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = 0
                    End If

                    If dr("QtVendaDia") IsNot DBNull.Value Then
                        .QtVendaDia = dr("QtVendaDia")
                    Else
                        .QtVendaDia = 0
                    End If

                    If dr("QtVolumeDisp") IsNot DBNull.Value Then
                        .QtVolumeDisp = dr("QtVolumeDisp")
                    Else
                        .QtVolumeDisp = 0
                    End If
                End With

                dadosVO.Add(registro)

            End While
            ' Closing here, before the loop, means no open 1300 reader on BDados remains while
            ' _geraRegistro1310 and _geraRegistro1320 open their own readers; the Close in Finally
            ' runs again only as a safeguard.
            If dr IsNot Nothing Then dr.Close()

            For Each Item As Registro1300VO In dadosVO

                ' The progress event carries the day being written, formatted as dd/MM/yyyy.
                RaiseEvent AndamentoDetalheRegistro(String.Concat("Incluindo registro 1300: Movimentação diária de combustíveis de ", Format(Item.DtLmc.Date, "dd/MM/yyyy")))

                Linha = String.Empty

                Dia = Item.DtLmc
                CdProduto = Item.CdProduto

                ' All quantities are rounded to three decimals before they are compared or
                ' subtracted, so differences below 0.0005 do not create a surplus or a loss.
                QtTotEstAbertura = Math.Round(Item.QtTotEstAbertura, 3)
                ' Below, only one of QtEstEscDia and QtEstDia is nonzero: if closing stock 1000.5
                ' is above book stock 998.2, QtEstDia is 2.3 and QtEstEscDia is 0; if it is below,
                ' the roles are swapped.
                QtTotVolumeRec = Math.Round(Item.QtTotVolumeRec, 3)

                'Estoque Perdido
                If (Math.Round(Item.QtEstoqueFechamento, 3) > Math.Round(Item.QtEstoqueEscritural, 3)) Then
                    QtEstEscDia = 0
                    QtEstDia = Math.Round(Item.QtEstoqueFechamento, 3) - Math.Round(Item.QtEstoqueEscritural, 3)
                Else
                    QtEstEscDia = Math.Round(Item.QtEstoqueEscritural, 3) - Math.Round(Item.QtEstoqueFechamento, 3)
                    QtEstDia = 0
                End If

                '' SALDO DO DIA = (ABERTURA DO DIA + RECEBIMENTO DO DIA) - VENDAS DO DIA
                ''********************************************************************************************''
                If (Item.QtVendaDia <= Item.QtVolumeDisp) Then
                    ' Normal case, sales not above available volume: opening 800 plus received 700
                    ' gives QtVolEst 1500; sales 500 give QtEstEsc 1000; with QtEstDia 2.3,
                    ' QtEstFech is 1002.3.
                    QtVendaEst = Math.Round(Item.QtVendaDia, 3)
                    QtVolEst = Math.Round(QtTotEstAbertura + QtTotVolumeRec, 3)
                    QtEstEsc = Math.Round(QtVolEst - QtVendaEst, 3)
                    QtEstFech = QtEstEsc - QtEstEscDia + QtEstDia
                Else
                    ' When sales exceed the available volume, the book balance is forced to zero
                    ' and the negative result moves into the closing-day field: volume 1500 and
                    ' sales 1600 with QtEstDia 2.3 give QtEstFech -97.7, so QtEstDia becomes -97.7
                    ' and QtEstEscDia becomes 0.
                    QtVendaEst = Math.Round(Item.QtVendaDia, 3)
                    QtVolEst = Math.Round(QtTotEstAbertura + QtTotVolumeRec, 3)
                    QtEstEsc = 0
                    QtEstFech = Math.Round(Math.Round(QtVolEst - QtVendaEst, 3) - Math.Round(QtEstEscDia, 3) + Math.Round(QtEstDia, 3), 3)
                    QtEstEscDia = 0
                    QtEstDia = QtEstFech

                End If
                ''********************************************************************************************''

                Linha &= "|"
                ' The product code, the day as ddMMyyyy, and seven quantities with three decimals
                ' follow REG, in the order given by the trailing comments.
                Linha &= "1300|"  ''REG
                Linha &= Item.CdProduto & "|"  ''COD_ITEM
                Linha &= Format(Item.DtLmc, "ddMMyyyy") & "|"  ''DT_EST
                Linha &= Format(Math.Round(QtTotEstAbertura, 3), "###########0.000") & "|"  ''QTD_ABERT_TQ
                Linha &= Format(Math.Round(QtTotVolumeRec, 3), "###########0.000") & "|"  ''QTD_ENTR_PROD
                Linha &= Format(Math.Round(QtVolEst, 3), "###########0.000") & "|"  ''QTD_DISP_PROD
                Linha &= Format(Math.Round(QtVendaEst, 3), "###########0.000") & "|"  ''QTD_VDA_DIARIA
                Linha &= Format(Math.Round(QtEstEsc, 3), "###########0.000") & "|" ''ESTQ_ESC_FINAL_DIA

                ' These two fields write the split difference worked out above, or the values
                ' overwritten in the oversold branch.
                Linha &= Format(Math.Round(QtEstEscDia, 3), "###########0.000") & "|"  ''SOBRA_OPERACIONAL
                Linha &= Format(Math.Round(QtEstDia, 3), "###########0.000") & "|"   ''ESTQ_FECH_DIA

                ' The last field is the closing stock from the database only when the derived
                ' QtEstFech is positive; in the oversold example above, -97.7 gives zero.
                If QtEstFech > 0 Then
                    Linha &= Format(Math.Round(Item.QtEstoqueFechamento, 3), "###########0.000") & "|" ''ESTOQUE FECHAMENTO SE FALTA DO BANCO
                Else
                    Linha &= Format(0, "###########0.000") & "|"
                End If

                ' The counters are raised before the child 1310 lines are written, and those lines
                ' add to the same block 1 total.
                QtLinhasBloco1 += 1
                QtRegistro1300 += 1

                ' The 1300 line is appended first, then its 1310 lines, so each tank breakdown
                ' follows its product line in the file.
                ConteudoArquivoStringBuilder.AppendLine(Linha)

                '----------------complementando com registro 1310 e suas ramificacoes----------
                Me._geraRegistro1310(ConteudoArquivoStringBuilder, Item.CdProduto, Item.DtLmc)
            Next
        Catch ex As Exception
            ' CdProduto and Dia hold either the last row read or the item being written, which
            ' points the message at the failing product and day.
            Throw New Exception("Houve erro ao gerar os registros 1300 (Movimentação diária de combustível); " & "Produto: " & CdProduto & ", Dia: " & Dia & ". " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Emits one 1310 line per pipe system of the product on the given day, derives the tank
    ''' fields, and writes the 1320 lines of that system under it when any field was filled from
    ''' real data.
    ''' </summary>
    Private Sub _geraRegistro1310(ByRef ConteudoArquivoStringBuilder As StringBuilder, CdProduto As Integer, DtEstoque As Date)
        Dim fabrica As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL()

        Dim dadosVO As New List(Of Registro1310VO)
        Dim CdSisTubulacao As Integer
        Dim QtEstIniDif, QtEstEscDia, QtEstDifDia As Decimal

        Dim dr As DbDataReader = Nothing
        Dim Linha As String

        Try
            ' The query is keyed by day and product, so it runs once for each 1300 line.
            dr = fabrica._registroSped1310(BDados, Contexto.CdPessoaUsuaria, DtEstoque, CdProduto)

            While dr.Read()

                Dim registro As New Registro1310VO

                With registro
                    If dr("CdSisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = dr("CdSisTubulacao")
                        CdSisTubulacao = dr("CdSisTubulacao")
                    Else
                        .CdSisTubulacao = 0
                        CdSisTubulacao = 0
                    End If

                    If dr("QtEstoque") IsNot DBNull.Value Then
                        .QtEstoque = dr("QtEstoque")
                    Else
                        .QtEstoque = 0
                    End If

                    If dr("NoTanque") IsNot DBNull.Value Then
                        .NoTanque = dr("NoTanque")
                    Else
                        .NoTanque = 0
                    End If

                    If dr("QtEstoqueAnt") IsNot DBNull.Value Then
                        .QtEstoqueAnt = dr("QtEstoqueAnt")
                    Else
                        .QtEstoqueAnt = 0
                    End If

                    If dr("QtEstoqueEscritural") IsNot DBNull.Value Then
                        .QtEstoqueEscritural = dr("QtEstoqueEscritural")
                    Else
                        .QtEstoqueEscritural = 0
                    End If

                    If dr("QtEntradas") IsNot DBNull.Value Then
                        .QtEntradas = dr("QtEntradas")
                    Else
                        .QtEntradas = 0
                    End If

                    If dr("QtEstoqueDisponivel") IsNot DBNull.Value Then
                        .QtEstoqueDisponivel = dr("QtEstoqueDisponivel")
                    Else
                        .QtEstoqueDisponivel = 0
                    End If

                    If dr("QtSaidas") IsNot DBNull.Value Then
                        .QtSaidas = dr("QtSaidas")
                    Else
                        .QtSaidas = 0
                    End If
                End With

                dadosVO.Add(registro)

            End While
            ' The reader is closed before the output loop so the nested 1320 query does not run
            ' while this reader is still open.
            If dr IsNot Nothing Then dr.Close()

            For Each Item As Registro1310VO In dadosVO
                Dim FlgExisteRegistroDetalhe As Boolean

                Linha = String.Empty

                ' Kept outside the list so the error message can report the system being
                ' processed.
                CdSisTubulacao = Item.CdSisTubulacao

                'Estoque Perdido
                If (Math.Round(Item.QtEstoque, 3) > Math.Round(Item.QtEstoqueEscritural, 3)) Then
                    ' Same split as in 1300: a physical stock of 50.2 against a book stock of 50.0
                    ' gives QtEstDifDia 0.2 and QtEstEscDia 0, and the reverse case puts the gap
                    ' in QtEstEscDia.
                    QtEstEscDia = 0
                    QtEstDifDia = Math.Round(Item.QtEstoque, 3) - Math.Round(Item.QtEstoqueEscritural, 3)
                Else
                    QtEstEscDia = Math.Round(Item.QtEstoqueEscritural, 3) - Math.Round(Item.QtEstoque, 3)
                    QtEstDifDia = 0
                End If

                ' Reset for each item, then set by any field below that is written from real data
                ' and not clamped to zero.
                FlgExisteRegistroDetalhe = False

                Linha &= "|"
                Linha &= "1310|"  ''REG

                ' A zero tank number is written as the literal 0, which is the same text the other
                ' branch would produce for zero.
                If Item.NoTanque = 0 Then
                    Linha &= "0" & "|"  ''NUM_TANQUE
                Else
                    Linha &= Item.NoTanque & "|"  ''NUM_TANQUE
                End If

                ' Negative initial stock is written as zero and does not mark the line as having
                ' detail.
                If Item.QtEstoqueAnt < 0 Then
                    ''QTD_ESTQ_INICIAL
                    Linha &= Format(0, "###########0.000") & "|"
                Else
                    ''QTD_ESTQ_INICIAL
                    Linha &= Format(Math.Round(Item.QtEstoqueAnt, 3), "###########0.000") & "|"
                    FlgExisteRegistroDetalhe = True
                End If

                ''QTD_ENTR
                Linha &= Format(Math.Round(Item.QtEntradas, 3), "###########0.000") & "|"

                If Item.QtEstoqueDisponivel < 0 Then
                    ''QTD_DISP
                    Linha &= Format(0, "###########0.000") & "|"
                Else
                    ''QTD_DISP
                    Linha &= Format(Math.Round(Item.QtEstoqueDisponivel, 3), "###########0.000") & "|"
                    FlgExisteRegistroDetalhe = True
                End If

                ' Both branches write the daily sale as available minus book stock, e.g. 1200.000
                ' - 950.000 gives 250.000; they differ only in the three fields that follow.
                If Item.QtSaidas < Item.QtEstoqueDisponivel Then

                    ''QTD_VDA_DIARIA
                    Linha &= Format(Math.Round(Math.Round(Item.QtEstoqueDisponivel, 3) - Math.Round(Item.QtEstoqueEscritural, 3), 3), "###########0.000") & "|"

                    ''ESTQ_ESC_FIN_DIA
                    Linha &= Format(Math.Round(Item.QtEstoqueEscritural, 3), "###########0.000") & "|"

                    'ESTQ_ESC_INI_DIA
                    Linha &= Format(Math.Round(QtEstEscDia, 3), "###########0.000") & "|"

                    'ESTQ_ESC_DIF_DIA    
                    Linha &= Format(Math.Round(QtEstDifDia, 3), "###########0.000") & "|"

                    FlgExisteRegistroDetalhe = True

                Else
                    ''QTD_VDA_DIARIA
                    Linha &= Format(Math.Round(Math.Round(Item.QtEstoqueDisponivel, 3) - Math.Round(Item.QtEstoqueEscritural, 3), 3), "###########0.000") & "|"

                    'MEDIÇÃO FÍSICA
                    Linha &= Format(0, "###########0.000") & "|"

                    ''ALTERAÇÃO DE VOLUME AMBIENTE
                    Linha &= Format(0, "###########0.000") & "|"

                    ''ESTOQUE ESCRITURAL
                    Linha &= Format(Item.QtEstoqueEscritural - QtEstEscDia + QtEstDifDia, "###########0.000") & "|"
                End If

                If Item.QtEstoque < 0 Then
                    Linha &= Format(0, "###########0.000") & "|"
                Else
                    ' With both differences taken from the rounded values, this works out to the
                    ' physical stock plus the rounding remainder of the book stock: book 100.0004
                    ' and physical 99.5 give QtEstEscDia 0.5 and QtEstIniDif 99.5004.
                    QtEstIniDif = Item.QtEstoqueEscritural - QtEstEscDia + QtEstDifDia

                    ' The derived value is written when it lies within 2 units of the stored
                    ' physical stock, otherwise the stored stock is used.
                    If Math.Abs(QtEstIniDif - Item.QtEstoque) < 2 Then
                        Linha &= Format(QtEstIniDif, "###########0.000") & "|"
                    Else
                        Linha &= Format(Item.QtEstoque, "###########0.000") & "|"
                    End If

                    FlgExisteRegistroDetalhe = True
                End If

                ' The 1310 line is appended before its 1320 lines, so the children follow the tank
                ' line.
                ConteudoArquivoStringBuilder.AppendLine(Linha)

                ' When every source quantity was negative and the sale was not below the available
                ' stock, no 1320 lines are written for this system.
                If FlgExisteRegistroDetalhe = True Then
                    Me._geraRegistro1320(ConteudoArquivoStringBuilder, Item.CdSisTubulacao, DtEstoque)
                End If

                ' The counters are raised after the 1320 lines are written; this only changes the
                ' order of the increments, not the totals.
                QtLinhasBloco1 += 1
                QtRegistro1310 += 1
            Next
        Catch ex As Exception
            ' Names the pipe system of the failing row together with the original message.
            Throw New Exception("Houve erro ao gerar os registros 1310 (Movimentação de combustivel por tanque); " & "CdSisTubulacao: " & CdSisTubulacao & ". " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

End Class
