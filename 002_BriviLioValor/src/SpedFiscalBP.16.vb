' Builds the block 1 and block 9 opening lines of a pipe-delimited SPED fiscal file for the
' company in Contexto.CdPessoaUsuaria. Each generator asks the DAL for a data reader, turns each
' row into a line that starts and ends with "|", and appends it to the shared StringBuilder. Each
' appended line also raises the shared counters QtLinhasBloco1 or QtLinhasBloco9 and its own
' QtRegistro counter. _geraRegistro1350 writes each pump line and then calls _geraRegistro1360 and
' _geraRegistro1370 for that pump, so its child lines follow it. _geraRegistro1990 writes the line
' total, so it must run after every other block 1 generator.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.VO.ModuloSpedVO.EscrituracaoContabilFiscalVO
Imports BriviLio.Valor.Controlador
Imports System.Text
Imports BriviLio.Valor.DAL
Imports BriviLio.Valor.Rotinas
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports BriviLio.Valor.OFX
Imports Newtonsoft.Json.Linq
Imports BriviLio.Valor.Comum.ItensFiscaisMarketPlace


Partial Public Class SpedFiscalBP

    ''' <summary>
    ''' Writes one 1320 line per nozzle row for the given piping code and movement date. Rows are
    ''' first copied into Registro1320VO objects, with database nulls mapped to 0 for codes and
    ''' quantities and to Nothing for texts. Lines are built only after the reader loop ends.
    ''' </summary>
    Private Sub _geraRegistro1320(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdSisTubulacao As Integer, ByVal DtMovimento As Date)
        Dim oDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim oDR As DbDataReader = Nothing
        Dim linhaSped As String
        Dim lst As New List(Of Registro1320VO)
        Try
            oDR = oDAL._registroSped1320B(BDados, Contexto.CdPessoaUsuaria, CdSisTubulacao, DtMovimento)
            Do While oDR.Read
                Dim obj As New Registro1320VO
                With obj
                    If Not IsDBNull(oDR("CdBico")) Then
                        .CdBico = CInt(oDR("CdBico"))
                    Else
                        .CdBico = 0
                    End If

                    If Not IsDBNull(oDR("CdDescontinuidadeEncerranteBico")) Then
                        .CdDescontinuidadeEncerranteBico = CInt(oDR("CdDescontinuidadeEncerranteBico"))
                    Else
                        .CdDescontinuidadeEncerranteBico = 0
                    End If

                    If Not IsDBNull(oDR("DsMotivo")) Then
                        .DsMotivo = CStr(oDR("DsMotivo"))
                    Else
                        .DsMotivo = Nothing
                    End If

                    If Not IsDBNull(oDR("NmEmpresaFezManutencaoBomba")) Then
                        .NmEmpresaFezManutencaoBomba = CStr(oDR("NmEmpresaFezManutencaoBomba"))
                    Else
                        .NmEmpresaFezManutencaoBomba = Nothing
                    End If

                    If Not IsDBNull(oDR("CdCnpjEmpresaFezManutencaoBomba")) Then
                        .CdCnpjEmpresaFezManutencaoBomba = CStr(oDR("CdCnpjEmpresaFezManutencaoBomba"))
                    Else
                        .CdCnpjEmpresaFezManutencaoBomba = Nothing
                    End If

                    If Not IsDBNull(oDR("CdCpfTecnicoFezManutencaoBomba")) Then
                        .CdCpfTecnicoFezManutencaoBomba = CStr(oDR("CdCpfTecnicoFezManutencaoBomba"))
                    Else
                        .CdCpfTecnicoFezManutencaoBomba = Nothing
                    End If

                    If Not IsDBNull(oDR("NoEncerranteFinal")) Then
                        .NoEncerranteFinal = CDec(oDR("NoEncerranteFinal"))
                    Else
                        .NoEncerranteFinal = 0
                    End If

                    If Not IsDBNull(oDR("NoEncerranteInicial")) Then
                        .NoEncerranteInicial = CDec(oDR("NoEncerranteInicial"))
                    Else
                        .NoEncerranteInicial = 0
                    End If

                    If Not IsDBNull(oDR("QtAfericao")) Then
                        .QtAfericao = CDec(oDR("QtAfericao"))
                    Else
                        .QtAfericao = 0
                    End If

                    If Not IsDBNull(oDR("QtVenda")) Then
                        .QtVenda = CDec(oDR("QtVenda"))
                    Else
                        .QtVenda = 0
                    End If
                End With
                lst.Add(obj)
            Loop
            ' Each line has ten fields after the record code: nozzle, discontinuity code, reason,
            ' maintenance company name, its CNPJ, technician CPF, then final reading, initial
            ' reading, calibration quantity and sales quantity.
            For Each item As Registro1320VO In lst
                linhaSped = String.Empty
                linhaSped += "|"
                linhaSped += "1320|"
                linhaSped += item.CdBico.ToString + "|"
                ' A discontinuity code of 0, including one that came from a null column, is
                ' written as an empty field instead of "0".
                If item.CdDescontinuidadeEncerranteBico <> 0 Then
                    linhaSped += item.CdDescontinuidadeEncerranteBico.ToString + "|"
                Else
                    linhaSped += "|"
                End If
                linhaSped += ValidarCampo.RemoveAcentos(item.DsMotivo).Trim + "|"
                linhaSped += ValidarCampo.RemoveAcentos(item.NmEmpresaFezManutencaoBomba).Trim + "|"
                linhaSped += ValidarCampo.RetirarMarcadores(item.CdCnpjEmpresaFezManutencaoBomba) + "|"
                linhaSped += ValidarCampo.RetirarMarcadores(item.CdCpfTecnicoFezManutencaoBomba) + "|"
                ' When the final reading is 0, the four-zero line built here is never appended or
                ' counted. The second test only runs when the final reading is non-zero, so it is
                ' false, and the branch depends only on the final reading.
                If item.NoEncerranteFinal = 0 OrElse (Convert.ToDouble(item.NoEncerranteFinal) = "0" And item.CdDescontinuidadeEncerranteBico = 0) Then                  'encerrante final
                    linhaSped += "0.000|0.000|0.000|0.000|"
                Else
                    ' Quantities use three decimals with at least one integer digit, e.g. 12345.5
                    ' becomes "12345.500" and 0.25 becomes "0.250".
                    linhaSped += Format(item.NoEncerranteFinal, "###########0.000") + "|"
                    ' A zero or negative initial reading is written as 0.000 rather than its
                    ' stored value.
                    If item.NoEncerranteInicial > 0 Then                        'E necessario preencher esse encerrante
                        linhaSped += Format(item.NoEncerranteInicial, "###########0.000") + "|"
                    Else
                        linhaSped += Format(0, "###########0.000") + "|"
                    End If
                    linhaSped += Format(item.QtAfericao, "###########0.000") + "|"
                    linhaSped += Format(item.QtVenda, "###########0.000") + "|"
                    ' The counters rise only here, together with the AppendLine, so skipped rows
                    ' leave both the line count and the record count unchanged.
                    QtLinhasBloco1 += 1
                    QtRegistro1320 += 1
                    ConteudoArquivoStringBuilder.AppendLine(linhaSped)
                End If
            Next
        Catch Error1 As Exception
            ' Only the message of the caught error is kept in the new exception, with a prefix
            ' naming record 1320.
            Throw New Exception("Houve erro ao gerar os registros 1320 (Volume de vendas por bico); " + Error1.Message)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one 1350 line per pump, with serial, manufacturer, model and pump type. After each
    ''' pump line it writes that pump's 1360 seals and 1370 nozzles. CdBomba is not written and only
    ''' serves as the key for those child queries.
    ''' </summary>
    Private Sub _geraRegistro1350(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtFinal As Date)
        Dim oDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim oDR As DbDataReader = Nothing
        Dim linhaSped As String
        Dim lst As New List(Of Registro1350VO)
        Try
            oDR = oDAL._registroSped1350(BDados, Contexto.CdPessoaUsuaria)
            Do While oDR.Read
                Dim obj As New Registro1350VO()
                With obj
                    If Not IsDBNull(oDR("DsSerieBomba")) Then
                        .DsSerieBomba = CStr(oDR("DsSerieBomba"))
                    Else
                        ' Null text columns become the string "0", which is written into the line
                        ' as is.
                        .DsSerieBomba = CStr(0)
                    End If
                    If Not IsDBNull(oDR("NmFabricanteBomba")) Then
                        .NmFabricanteBomba = CStr(oDR("NmFabricanteBomba"))
                    Else
                        .NmFabricanteBomba = CStr(0)
                    End If
                    If Not IsDBNull(oDR("DsModeloBomba")) Then
                        .DsModeloBomba = CStr(oDR("DsModeloBomba"))
                    Else
                        .DsModeloBomba = CStr(0)
                    End If
                    If Not IsDBNull(oDR("NoTipoBomba")) Then
                        .NoTipoBomba = CInt(oDR("NoTipoBomba"))
                    Else
                        .NoTipoBomba = 0
                    End If
                    If Not IsDBNull(oDR("CdBomba")) Then
                        .CdBomba = CInt(oDR("CdBomba"))
                    Else
                        .CdBomba = 0
                    End If
                End With
                lst.Add(obj)
            Loop
            ' The reader is closed before the loop, so the rows are already in the list when the
            ' 1360 and 1370 queries open their own readers. The Finally block closes it again.
            If oDR IsNot Nothing Then oDR.Close()
            For Each item As Registro1350VO In lst
                linhaSped = String.Empty
                linhaSped += "|"
                linhaSped += "1350|"
                linhaSped += item.DsSerieBomba + "|"
                linhaSped += item.NmFabricanteBomba + "|"
                linhaSped += item.DsModeloBomba + "|"
                linhaSped += CStr(item.NoTipoBomba) + "|"
                QtLinhasBloco1 += 1
                QtRegistro1350 += 1
                ConteudoArquivoStringBuilder.AppendLine(linhaSped)
                ' The child calls run inside this Try, so a failure in 1360 or 1370 is wrapped a
                ' second time with the 1350 message.
                _geraRegistro1360(ConteudoArquivoStringBuilder, item.CdBomba, DtFinal)
                _geraRegistro1370(ConteudoArquivoStringBuilder, item.CdBomba)
            Next
        Catch Error1 As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros1350 :    " & Error1.Message)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one 1360 line per seal of the pump, with the trimmed seal number and its application
    ''' date as ddMMyyyy.
    ''' </summary>
    Private Sub _geraRegistro1360(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdBomba As Integer, ByVal DtFinal As Date)
        Dim oDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim oDR As DbDataReader = Nothing
        Dim linhaSped As String
        Try
            oDR = oDAL._registroSped1360(BDados, Contexto.CdPessoaUsuaria, CdBomba)
            Do While oDR.Read
                linhaSped = String.Empty
                linhaSped += "|"
                linhaSped += "1360|"
                linhaSped += Trim(oDR("DsLacreBomba")) + "|"

                ' A seal applied on or after DtFinal is reported with DtFinal, so the written date
                ' is never later than the end of the period. The comparison works on the raw
                ' reader value, relying on late binding.
                If oDR("DtAplicacaoLacreBomba") < DtFinal Then 'IMPORTANTE!!!!!
                    linhaSped += Format(oDR("DtAplicacaoLacreBomba"), "ddMMyyyy") + "|"
                Else
                    linhaSped += Format(DtFinal, "ddMMyyyy") + "|"
                End If

                QtLinhasBloco1 += 1
                QtRegistro1360 += 1
                ConteudoArquivoStringBuilder.AppendLine(linhaSped)
            Loop
        Catch Error1 As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros1360 :    " & Error1.Message)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one 1370 line per nozzle of the pump, with the nozzle code, product code and tank
    ''' number concatenated exactly as the reader returns them, without formatting.
    ''' </summary>
    Private Sub _geraRegistro1370(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdBomba As Integer)
        Dim oDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim oDR As DbDataReader = Nothing
        Dim linhaSped As String
        Try
            oDR = oDAL._registroSped1370(BDados, Contexto.CdPessoaUsuaria, CdBomba)
            Do While oDR.Read
                linhaSped = String.Empty
                linhaSped += "|"
                linhaSped += "1370|"
                linhaSped &= oDR("CdBico") & "|"
                linhaSped &= oDR("CdProduto") & "|"
                linhaSped &= oDR("NoTanque") & "|"
                ' Unlike 1320, every row read here is written and counted.
                ConteudoArquivoStringBuilder.AppendLine(linhaSped)
                QtLinhasBloco1 += 1
                QtRegistro1370 += 1
            Loop
        Catch Error1 As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros1370 :    " & Error1.Message)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Writes one 1600 line per CdPessoa row for the period from DtInicio to DtFinal, with credit
    ''' card and debit card totals.
    ''' </summary>
    Private Sub _geraRegistro1600(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim oDAL As ISpedFiscalDAL = FabricaDeDados.FabricarSpedFiscalDAL
        Dim oDR As DbDataReader = Nothing
        Dim linhaSped As String
        Try
            oDR = oDAL._registroSped1600(BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)
            Do While oDR.Read
                linhaSped = String.Empty
                linhaSped += "|"
                linhaSped += "1600|"
                linhaSped &= oDR("CdPessoa") & "|"
                ' Card totals use two decimals, e.g. 1500 becomes "1500.00" and 0 becomes "0.00".
                linhaSped += Format(oDR("VlCartaoCredito"), "###########0.00") + "|"
                linhaSped += Format(oDR("VlCartaoDebito"), "###########0.00") + "|"
                ConteudoArquivoStringBuilder.AppendLine(linhaSped)
                QtLinhasBloco1 += 1
                QtRegistro1600 += 1
            Loop
        Catch Error1 As Exception
            Throw New Exception("Houve um erro ao gerar os registros 1600 (vendas a cartão); " + Error1.Message)
        Finally
            If oDR IsNot Nothing Then oDR.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Closes block 1 with a 1990 line whose only field is the number of block 1 lines.
    ''' </summary>
    Private Sub _geraRegistro1990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Dim linhaSped As String
        Try
            ' The counter is raised before it is written, so the total includes this closing line.
            ' For example, if 9 block 1 lines were counted before, the line is "|1990|10|".
            QtLinhasBloco1 += 1
            QtRegistro1990 += 1
            linhaSped = String.Empty
            linhaSped += "|"
            linhaSped += "1990|"
            linhaSped += QtLinhasBloco1.ToString + "|"
            ConteudoArquivoStringBuilder.AppendLine(linhaSped)
        Catch Error1 As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros1990 :    " & Error1.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens block 9 with a 9001 line whose indicator field is the constant 0, and counts it in
    ''' QtLinhasBloco9.
    ''' </summary>
    Private Sub _geraRegistro9001(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Dim linhaSped As String
        Try
            QtLinhasBloco9 += 1
            QtRegistro9001 += 1
            linhaSped = String.Empty
            linhaSped += "|"
            linhaSped += "9001|"
            linhaSped += "0|"
            ConteudoArquivoStringBuilder.AppendLine(linhaSped)
        Catch Error1 As Exception
            Throw New Exception("Houve um erro, quando estava sendo gerado os registros9001 :    " & Error1.Message)
        End Try
    End Sub
End Class
