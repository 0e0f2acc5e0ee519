' Loads one incoming-note record by its four key values and returns it as a NotaEntradaBO, or
' Nothing when no row matches. The method first rejects a call where every key is zero, then opens
' the connection held in BDados, checks the "Consultar" permission and asks the data-access object
' from FabricaDeDados for a reader. Only the first row is copied into a new NotaEntradaBO, column
' by column, with a fixed default for each NULL. The Finally block closes the connection and the
' reader on every path, including permission denial and failures.
Imports System.Data.Common

Partial Public Class NotaEntradaBP

    ''' <summary>
    ''' The four key parameters are declared ByRef but this method only reads them and passes them
    ''' to the data-access call, so the caller's variables are left unchanged here.
    ''' </summary>
    Public Function Obter(ByRef CdFornecedor As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As NotaEntradaBO

        ' The And operators evaluate all four comparisons, and the call is rejected only when
        ' every key is zero; a single nonzero key is enough to continue. For example, NoNota = 123
        ' with the other three at 0 passes this check and reaches the query. The throw happens
        ' before the Try, so no connection has been opened yet and none needs closing.
        If (CdFornecedor = 0 And CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0) Then
            Throw New Exception("Erro na consulta da NotaEntrada, não foi informado o código para pesquisa")
        End If

        ' The data-access object is created before the connection opens. It receives the open
        ' BDados later, in the _obter call.
        Dim acessoDAO = FabricaDeDados.FabricarNotaEntradaDAL
        ' The reader starts as Nothing so that the Finally block can tell whether _obter ever
        ' returned one. It stays Nothing when the permission check throws first.
        Dim dr As DbDataReader = Nothing

        ' This stays Nothing unless a row is read, so callers must test the result for Nothing
        ' rather than expect an empty object.
        Dim registro As NotaEntradaBO = Nothing

        Try
            ' The connection is opened inside the Try, so the Finally block closes it whether the
            ' permission check, the query or the mapping fails.
            BDados.AbrirConexao()

            ' When _acessoPermitido returns False, an ErroGenericoException is thrown. It passes
            ' through the Catch and is rethrown after the connection has been closed.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar nota de entrada")
            End If
            ' The query receives the same shared BDados connection that was opened above, and the
            ' reader it returns is consumed only once, forward-only, by the mapping below.
            dr = acessoDAO._obter(BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, NoNota)

            ' Only the first row is read. If the keys match several rows, the others are ignored,
            ' and if none match, the method returns Nothing without raising an error.
            If dr.Read Then
                ' The new object is built with the same BDados instance, so it shares the
                ' connection object this method opens and then closes.
                registro = New NotaEntradaBO(BDados)
                With registro

                    ' Every column below follows this pattern. IIf evaluates both branches and
                    ' returns an Object, which CBool turns back into the DBNull test. A NULL
                    ' becomes String.Empty for text, 0 for numbers, DateTime.MinValue for dates
                    ' and False for flags, so after loading a stored empty string, zero or False
                    ' cannot be told apart from NULL. Reading a column name that the reader does
                    ' not return makes dr.Item throw.
                    If CBool(IIf(dr.Item("Cd_Cfop") Is DBNull.Value, True, False)) Then
                        .CdCfop = String.Empty

                    Else
                        .CdCfop = CType(dr.Item("Cd_Cfop"), String)
                    End If
                    If CBool(IIf(dr.Item("Cd_ForFrete") Is DBNull.Value, True, False)) Then
                        .CdForFrete = 0

                    Else
                        .CdForFrete = CType(dr.Item("Cd_ForFrete"), Integer)
                    End If
                    If CBool(IIf(dr.Item("Cd_Fornecedor") Is DBNull.Value, True, False)) Then
                        .CdFornecedor = 0

                    Else
                        .CdFornecedor = CType(dr.Item("Cd_Fornecedor"), Integer)
                    End If
                    If CBool(IIf(dr.Item("Cd_Operacao") Is DBNull.Value, True, False)) Then
                        .CdOperacao = 0

                    Else
                        ' Cd_Operacao is converted to Byte, so any stored value outside 0 to 255,
                        ' such as 300, raises an OverflowException here. The exception is rethrown
                        ' to the caller after cleanup.
                        .CdOperacao = CType(dr.Item("Cd_Operacao"), Byte)
                    End If
                    If CBool(IIf(dr.Item("Ds_Operacao") Is DBNull.Value, True, False)) Then
                        .DsOperacao = String.Empty

                    Else
                        .DsOperacao = CType(dr.Item("Ds_Operacao"), String)
                    End If
                    If CBool(IIf(dr.Item("Cd_PessoaUsuaria") Is DBNull.Value, True, False)) Then
                        .CdPessoaUsuaria = 0

                    Else
                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), Integer)
                    End If
                    If CBool(IIf(dr.Item("Cd_TipoNF") Is DBNull.Value, True, False)) Then
                        .CdTipoNF = 0

                    Else
                        ' Like Cd_Operacao, the type code must fit in a Byte, which matches the
                        ' Byte type of the CdTipoNF parameter used as a key.
                        .CdTipoNF = CType(dr.Item("Cd_TipoNF"), Byte)
                    End If
                    If CBool(IIf(dr.Item("Cd_Veiculo1") Is DBNull.Value, True, False)) Then
                        .CdVeiculo1 = String.Empty

                    Else
                        .CdVeiculo1 = CType(dr.Item("Cd_Veiculo1"), String)
                    End If
                    If CBool(IIf(dr.Item("Cd_Veiculo2") Is DBNull.Value, True, False)) Then
                        .CdVeiculo2 = String.Empty

                    Else
                        .CdVeiculo2 = CType(dr.Item("Cd_Veiculo2"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_ChaveNfe") Is DBNull.Value, True, False)) Then
                        .DsChaveNfe = String.Empty

                    Else
                        .DsChaveNfe = CType(dr.Item("Ds_ChaveNfe"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_Serie") Is DBNull.Value, True, False)) Then
                        .DsSerie = String.Empty

                    Else
                        .DsSerie = CType(dr.Item("Ds_Serie"), String)
                    End If
                    If CBool(IIf(dr.Item("Dt_Emissao") Is DBNull.Value, True, False)) Then
                        ' DateTime.MinValue marks a missing emission date, so code that reads
                        ' DtEmissao should compare against MinValue instead of testing for
                        ' Nothing.
                        .DtEmissao = DateTime.MinValue

                    Else
                        .DtEmissao = CType(dr.Item("Dt_Emissao"), Date)
                    End If
                    If CBool(IIf(dr.Item("Dt_Entrega") Is DBNull.Value, True, False)) Then
                        .DtEntrega = DateTime.MinValue

                    Else
                        .DtEntrega = CType(dr.Item("Dt_Entrega"), Date)
                    End If
                    If CBool(IIf(dr.Item("Dt_Saida") Is DBNull.Value, True, False)) Then
                        .DtSaida = DateTime.MinValue

                    Else
                        .DtSaida = CType(dr.Item("Dt_Saida"), Date)
                    End If
                    If CBool(IIf(dr.Item("Ic_Concluido") Is DBNull.Value, True, False)) Then
                        .IcConcluido = False

                    Else
                        ' CType to Boolean accepts a numeric flag as well as a boolean value: 0
                        ' becomes False and any nonzero number, such as 1, becomes True.
                        .IcConcluido = CType(dr.Item("Ic_Concluido"), Boolean)
                    End If
                    If CBool(IIf(dr.Item("Ic_NotaAvulsa") Is DBNull.Value, True, False)) Then
                        .IcNotaAvulsa = False

                    Else
                        .IcNotaAvulsa = CType(dr.Item("Ic_NotaAvulsa"), Boolean)
                    End If
                    If CBool(IIf(dr.Item("Ic_Sincronizado") Is DBNull.Value, True, False)) Then
                        .IcSincronizado = False

                    Else
                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), Boolean)
                    End If
                    If CBool(IIf(dr.Item("No_ConhFrete") Is DBNull.Value, True, False)) Then
                        .NoConhFrete = String.Empty

                    Else
                        .NoConhFrete = CType(dr.Item("No_ConhFrete"), String)
                    End If
                    If CBool(IIf(dr.Item("No_Despesa") Is DBNull.Value, True, False)) Then
                        .NoDespesa = 0

                    Else
                        ' Integer columns such as No_Despesa and No_Entrada default to 0 on NULL,
                        ' so 0 also means "not set" for these fields.
                        .NoDespesa = CType(dr.Item("No_Despesa"), Integer)
                    End If
                    If CBool(IIf(dr.Item("No_Entrada") Is DBNull.Value, True, False)) Then
                        .NoEntrada = 0

                    Else
                        .NoEntrada = CType(dr.Item("No_Entrada"), Integer)
                    End If
                    If CBool(IIf(dr.Item("No_Nota") Is DBNull.Value, True, False)) Then
                        .NoNota = 0

                    Else
                        .NoNota = CType(dr.Item("No_Nota"), Integer)
                    End If
                    If CBool(IIf(dr.Item("No_TipoEntrada") Is DBNull.Value, True, False)) Then
                        .NoTipoEntrada = 0

                    Else
                        ' No_TipoEntrada and No_TipoFrete below are Byte fields, and they carry
                        ' the same 0 to 255 range limit as Cd_Operacao.
                        .NoTipoEntrada = CType(dr.Item("No_TipoEntrada"), Byte)
                    End If
                    If CBool(IIf(dr.Item("No_TipoFrete") Is DBNull.Value, True, False)) Then
                        .NoTipoFrete = 0

                    Else
                        .NoTipoFrete = CType(dr.Item("No_TipoFrete"), Byte)
                    End If
                    If CBool(IIf(dr.Item("Vl_AcrescimoGeral") Is DBNull.Value, True, False)) Then
                        .VlAcrescimoGeral = 0

                    Else
                        ' Monetary columns are read as Decimal, and a NULL becomes 0. Any total
                        ' computed from these fields therefore treats missing values as zero
                        ' rather than failing.
                        .VlAcrescimoGeral = CType(dr.Item("Vl_AcrescimoGeral"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_BasCalIcms") Is DBNull.Value, True, False)) Then
                        .VlBasCalIcms = 0

                    Else
                        .VlBasCalIcms = CType(dr.Item("Vl_BasCalIcms"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_BasCalIcmsST") Is DBNull.Value, True, False)) Then
                        .VlBasCalIcmsST = 0

                    Else
                        .VlBasCalIcmsST = CType(dr.Item("Vl_BasCalIcmsST"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_BCCofins") Is DBNull.Value, True, False)) Then
                        .VlBCCofins = 0

                    Else
                        .VlBCCofins = CType(dr.Item("Vl_BCCofins"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_BCPis") Is DBNull.Value, True, False)) Then
                        .VlBCPis = 0

                    Else
                        .VlBCPis = CType(dr.Item("Vl_BCPis"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_DescontoGeral") Is DBNull.Value, True, False)) Then
                        .VlDescontoGeral = 0

                    Else
                        .VlDescontoGeral = CType(dr.Item("Vl_DescontoGeral"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_Frete") Is DBNull.Value, True, False)) Then
                        .VlFrete = 0

                    Else
                        .VlFrete = CType(dr.Item("Vl_Frete"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_FreteCTRC") Is DBNull.Value, True, False)) Then
                        .VlFreteCTRC = 0

                    Else
                        .VlFreteCTRC = CType(dr.Item("Vl_FreteCTRC"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_Icms") Is DBNull.Value, True, False)) Then
                        .VlIcms = 0

                    Else
                        .VlIcms = CType(dr.Item("Vl_Icms"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_IcmsST") Is DBNull.Value, True, False)) Then
                        .VlIcmsST = 0

                    Else
                        .VlIcmsST = CType(dr.Item("Vl_IcmsST"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_IPI") Is DBNull.Value, True, False)) Then
                        .VlIPI = 0

                    Else
                        .VlIPI = CType(dr.Item("Vl_IPI"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_OutrasDespesas") Is DBNull.Value, True, False)) Then
                        .VlOutrasDespesas = 0

                    Else
                        .VlOutrasDespesas = CType(dr.Item("Vl_OutrasDespesas"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_Seguro") Is DBNull.Value, True, False)) Then
                        .VlSeguro = 0

                    Else
                        .VlSeguro = CType(dr.Item("Vl_Seguro"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_Total") Is DBNull.Value, True, False)) Then
                        .VlTotal = 0

                    Else
                        .VlTotal = CType(dr.Item("Vl_Total"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_TotProd") Is DBNull.Value, True, False)) Then
                        .VlTotProd = 0

                    Else
                        .VlTotProd = CType(dr.Item("Vl_TotProd"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Nm_Fornecedor") Is DBNull.Value, True, False)) Then
                        .NmFornecedor = String.Empty

                    Else
                        ' Nm_Fornecedor is read from the same reader row as the key columns and
                        ' defaults to String.Empty when NULL.
                        .NmFornecedor = CType(dr.Item("Nm_Fornecedor"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_ChaveNfeOrigem") Is DBNull.Value, True, False)) Then
                        .DsChaveNfeOrigem = String.Empty

                    Else
                        .DsChaveNfeOrigem = CType(dr.Item("Ds_ChaveNfeOrigem"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_MotivoRejeicao") Is DBNull.Value, True, False)) Then
                        .DsMotivoRejeicao = String.Empty

                    Else
                        .DsMotivoRejeicao = CType(dr.Item("Ds_MotivoRejeicao"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_ProtocoloCancelamento") Is DBNull.Value, True, False)) Then
                        .DsProtocoloCancelamento = String.Empty

                    Else
                        .DsProtocoloCancelamento = CType(dr.Item("Ds_ProtocoloCancelamento"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_ProtocoloNfe") Is DBNull.Value, True, False)) Then
                        .DsProtocoloNfe = String.Empty

                    Else
                        .DsProtocoloNfe = CType(dr.Item("Ds_ProtocoloNfe"), String)
                    End If
                    If CBool(IIf(dr.Item("Ic_Cancelada") Is DBNull.Value, True, False)) Then
                        .IcCancelada = False

                    Else
                        ' A NULL Ic_Cancelada loads as False, so a note without a stored
                        ' cancellation flag looks the same as one that is not cancelled.
                        .IcCancelada = CType(dr.Item("Ic_Cancelada"), Boolean)
                    End If
                    If CBool(IIf(dr.Item("Nm_Observacao") Is DBNull.Value, True, False)) Then
                        .NmObservacao = String.Empty

                    Else
                        .NmObservacao = CType(dr.Item("Nm_Observacao"), String)
                    End If
                    If CBool(IIf(dr.Item("No_StatusNFe") Is DBNull.Value, True, False)) Then
                        .NoStatusNFe = 0

                    Else
                        ' A NULL status becomes 0, so callers cannot tell a stored status of 0
                        ' from a missing one.
                        .NoStatusNFe = CType(dr.Item("No_StatusNFe"), Integer)
                    End If
                    If CBool(IIf(dr.Item("Vl_FCP") Is DBNull.Value, True, False)) Then
                        .VlFCP = 0

                    Else
                        .VlFCP = CType(dr.Item("Vl_FCP"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_FCPST") Is DBNull.Value, True, False)) Then
                        .VlFCPST = 0

                    Else
                        .VlFCPST = CType(dr.Item("Vl_FCPST"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Vl_FCPSTRet") Is DBNull.Value, True, False)) Then
                        .VlFCPSTRet = 0

                    Else
                        .VlFCPSTRet = CType(dr.Item("Vl_FCPSTRet"), Decimal)
                    End If
                    If CBool(IIf(dr.Item("Nm_Transportador") Is DBNull.Value, True, False)) Then
                        .NmTransportador = String.Empty

                    Else
                        .NmTransportador = CType(dr.Item("Nm_Transportador"), String)
                    End If
                    If CBool(IIf(dr.Item("Ds_MesAnoReferencia") Is DBNull.Value, True, False)) Then
                        .DsMesAnoReferencia = String.Empty

                    Else
                        ' The month-and-year reference is kept as the raw string from the column.
                        ' No date parsing happens here.
                        .DsMesAnoReferencia = CType(dr.Item("Ds_MesAnoReferencia"), String)
                    End If
                    If CBool(IIf(dr.Item("No_CheckSum") Is DBNull.Value, True, False)) Then
                        .NoCheckSum = 0

                    Else
                        ' No_CheckSum is the last column mapped. It is read as Integer and
                        ' defaults to 0 when NULL.
                        .NoCheckSum = CType(dr.Item("No_CheckSum"), Integer)
                    End If
                End With
            End If

        Catch excecao As Exception
            ' Every exception, including the permission error and any conversion error from the
            ' mapping, goes back to the caller unchanged in type. The Finally block still runs
            ' before it leaves the method.
            Throw excecao
        Finally
            ' This runs on success, on no row, on permission denial and on any exception, so the
            ' connection opened above never stays open past this call.
            BDados.FecharConexao()

            ' The Nothing test covers failures that happen before _obter returns a reader, such as
            ' a denied permission.
            If dr IsNot Nothing Then dr.Close()

        End Try

        ' The result is the filled object when a row was read, or Nothing when the keys matched no
        ' row.
        Return registro

    End Function

End Class
