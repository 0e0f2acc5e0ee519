' Loads incoming invoice records as business objects. The method first checks that the user may
' run "Consultar", then passes its filter arguments unchanged to a data-access object built by
' FabricaDeDados. It walks the returned reader one row at a time and copies each column into a new
' NotaEntradaBO. Each database null is replaced with an empty string, False, zero or Nothing. The
' reader is closed in a Finally block whether the loop ends normally or throws.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorCTe

Partial Public Class NotaEntradaBP




#Region " Métodos Privados "

    ''' <summary>
    ''' Returns one NotaEntradaBO per row the data layer returns, or an empty list when no row
    ''' matches. How the default values 0, "" and Nothing narrow the filter is decided inside the
    ''' data layer's _consultar, not here. When any parameter is left out, the default is passed on
    ''' as it stands.
    ''' </summary>
    Friend Function _consultar(
          Optional ByVal CdFornecedor As Integer = 0, _
          Optional ByVal CdPessoaUsuaria As Integer = 0, _
          Optional ByVal CdTipoNF As Integer = 0, _
          Optional ByVal DsChaveNfe As String = "", _
          Optional ByVal DtEmissaoInicial As Date = Nothing, _
          Optional ByVal DtEmissaoFinal As Date = Nothing, _
          Optional ByVal DtEntregaInicial As Date = Nothing, _
          Optional ByVal DtEntregaFinal As Date = Nothing, _
          Optional ByVal DtSaidaInicial As Date = Nothing, _
          Optional ByVal DtSaidaFinal As Date = Nothing, _
          Optional ByVal NoDespesa As Integer = 0, _
          Optional ByVal NoEntrada As Integer = 0, _
          Optional ByVal NoNota As Integer = 0, _
          Optional ByVal NoTipoEntrada As Integer = 0, _
          Optional ByVal NmFornecedor As String = "", _
          Optional ByVal CdTransportador As Integer = 0, _
          Optional ByVal CdCgcCpf As String = "" _
          ) As List(Of NotaEntradaBO)
        ' A new data-access instance is made on every call, so no reader or query state carries
        ' over between calls.
        Dim objNotaEntradaDAL As INotaEntradaDAL = FabricaDeDados.FabricarNotaEntradaDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever obtained
        ' before a failure.
        Dim objdr As DbDataReader = Nothing
        Dim ListaNotasEntrada As New List(Of NotaEntradaBO)

        Try
            ' The permission check runs before any database access. A denied user gets
            ' ErroGenericoException, and the Finally block then finds objdr still Nothing and
            ' skips the close.
            If Me._acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar nota de entrada")
            End If
            ' Me.BDados is the same database context later handed to each NotaEntradaBO
            ' constructor, so the loaded objects work against the connection that read them.
            objdr = objNotaEntradaDAL._consultar(Me.BDados, CdFornecedor, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, DtEmissaoInicial, DtEmissaoFinal, DtEntregaInicial, DtEntregaFinal, DtSaidaInicial, DtSaidaFinal, NoDespesa, NoEntrada, NoNota, NoTipoEntrada, NmFornecedor, CdTransportador, CdCgcCpf)

            ' Read moves to the next row and returns False after the last one. An empty result
            ' leaves the list empty without error.
            Do While objdr.Read()

                ' A separate object is created for each row, so entries in the list never share
                ' field values.
                Dim objNotaEntradaBO As New NotaEntradaBO(Me.BDados)

                With objNotaEntradaBO
                    ' Every column is compared with DBNull before conversion because CStr, CInt,
                    ' CDate and CDec throw InvalidCastException on DBNull. A null text column
                    ' becomes String.Empty.
                    If Not objdr("Cd_Cfop") Is DBNull.Value Then .CdCfop = CStr(objdr("Cd_Cfop")) Else .CdCfop = String.Empty
                    ' Nothing given to a non-nullable Integer property stores 0, so a null and a
                    ' stored zero look the same after mapping. They differ only if the property is
                    ' nullable.
                    If Not objdr("Cd_ForFrete") Is DBNull.Value Then .CdForFrete = CInt(objdr("Cd_ForFrete")) Else .CdForFrete = Nothing
                    If Not objdr("Cd_Fornecedor") Is DBNull.Value Then .CdFornecedor = CInt(objdr("Cd_Fornecedor")) Else .CdFornecedor = Nothing
                    ' CByte throws OverflowException for values outside 0 to 255, so a stored 300
                    ' aborts the whole load rather than being truncated.
                    If Not objdr("Cd_Operacao") Is DBNull.Value Then .CdOperacao = CByte(objdr("Cd_Operacao")) Else .CdOperacao = Nothing
                    If Not objdr("Ds_Operacao") Is DBNull.Value Then .DsOperacao = CStr(objdr("Ds_Operacao")) Else .DsOperacao = String.Empty
                    If Not objdr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(objdr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not objdr("Cd_TipoNF") Is DBNull.Value Then .CdTipoNF = CByte(objdr("Cd_TipoNF")) Else .CdTipoNF = Nothing
                    If Not objdr("Cd_Veiculo1") Is DBNull.Value Then .CdVeiculo1 = CStr(objdr("Cd_Veiculo1")) Else .CdVeiculo1 = String.Empty
                    If Not objdr("Cd_Veiculo2") Is DBNull.Value Then .CdVeiculo2 = CStr(objdr("Cd_Veiculo2")) Else .CdVeiculo2 = String.Empty
                    If Not objdr("Ds_ChaveNfe") Is DBNull.Value Then .DsChaveNfe = CStr(objdr("Ds_ChaveNfe")) Else .DsChaveNfe = String.Empty
                    If Not objdr("Ds_Serie") Is DBNull.Value Then .DsSerie = CStr(objdr("Ds_Serie")) Else .DsSerie = String.Empty
                    ' For a non-nullable Date property, Nothing yields the minimum DateTime value,
                    ' which callers would have to treat as "no date".
                    If Not objdr("Dt_Emissao") Is DBNull.Value Then .DtEmissao = CDate(objdr("Dt_Emissao")) Else .DtEmissao = Nothing
                    If Not objdr("Dt_Entrega") Is DBNull.Value Then .DtEntrega = CDate(objdr("Dt_Entrega")) Else .DtEntrega = Nothing
                    If Not objdr("Dt_Saida") Is DBNull.Value Then .DtSaida = CDate(objdr("Dt_Saida")) Else .DtSaida = Nothing
                    ' CBool maps any nonzero numeric value to True and zero to False. A null flag
                    ' is stored explicitly as False.
                    If Not objdr("Ic_Concluido") Is DBNull.Value Then .IcConcluido = CBool(objdr("Ic_Concluido")) Else .IcConcluido = False
                    If Not objdr("Ic_NotaAvulsa") Is DBNull.Value Then .IcNotaAvulsa = CBool(objdr("Ic_NotaAvulsa")) Else .IcNotaAvulsa = False
                    If Not objdr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(objdr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If Not objdr("No_ConhFrete") Is DBNull.Value Then .NoConhFrete = CStr(objdr("No_ConhFrete")) Else .NoConhFrete = String.Empty
                    If Not objdr("No_Despesa") Is DBNull.Value Then .NoDespesa = CInt(objdr("No_Despesa")) Else .NoDespesa = Nothing
                    If Not objdr("No_Entrada") Is DBNull.Value Then .NoEntrada = CInt(objdr("No_Entrada")) Else .NoEntrada = Nothing
                    If Not objdr("No_Nota") Is DBNull.Value Then .NoNota = CInt(objdr("No_Nota")) Else .NoNota = Nothing
                    If Not objdr("No_TipoEntrada") Is DBNull.Value Then .NoTipoEntrada = CByte(objdr("No_TipoEntrada")) Else .NoTipoEntrada = Nothing
                    If Not objdr("No_TipoFrete") Is DBNull.Value Then .NoTipoFrete = CByte(objdr("No_TipoFrete")) Else .NoTipoFrete = Nothing
                    ' Monetary columns are read with CDec so they keep exact decimal precision. A
                    ' null amount becomes Nothing, which is 0 for a plain Decimal property.
                    If Not objdr("Vl_AcrescimoGeral") Is DBNull.Value Then .VlAcrescimoGeral = CDec(objdr("Vl_AcrescimoGeral")) Else .VlAcrescimoGeral = Nothing
                    If Not objdr("Vl_BasCalIcms") Is DBNull.Value Then .VlBasCalIcms = CDec(objdr("Vl_BasCalIcms")) Else .VlBasCalIcms = Nothing
                    If Not objdr("Vl_BasCalIcmsST") Is DBNull.Value Then .VlBasCalIcmsST = CDec(objdr("Vl_BasCalIcmsST")) Else .VlBasCalIcmsST = Nothing
                    If Not objdr("Vl_BCCofins") Is DBNull.Value Then .VlBCCofins = CDec(objdr("Vl_BCCofins")) Else .VlBCCofins = Nothing
                    If Not objdr("Vl_BCPis") Is DBNull.Value Then .VlBCPis = CDec(objdr("Vl_BCPis")) Else .VlBCPis = Nothing
                    If Not objdr("Vl_DescontoGeral") Is DBNull.Value Then .VlDescontoGeral = CDec(objdr("Vl_DescontoGeral")) Else .VlDescontoGeral = Nothing
                    If Not objdr("Vl_Frete") Is DBNull.Value Then .VlFrete = CDec(objdr("Vl_Frete")) Else .VlFrete = Nothing
                    If Not objdr("Vl_FreteCTRC") Is DBNull.Value Then .VlFreteCTRC = CDec(objdr("Vl_FreteCTRC")) Else .VlFreteCTRC = Nothing
                    If Not objdr("Vl_Icms") Is DBNull.Value Then .VlIcms = CDec(objdr("Vl_Icms")) Else .VlIcms = Nothing
                    If Not objdr("Vl_IcmsST") Is DBNull.Value Then .VlIcmsST = CDec(objdr("Vl_IcmsST")) Else .VlIcmsST = Nothing
                    If Not objdr("Vl_IPI") Is DBNull.Value Then .VlIPI = CDec(objdr("Vl_IPI")) Else .VlIPI = Nothing
                    If Not objdr("Vl_OutrasDespesas") Is DBNull.Value Then .VlOutrasDespesas = CDec(objdr("Vl_OutrasDespesas")) Else .VlOutrasDespesas = Nothing
                    If Not objdr("Vl_Seguro") Is DBNull.Value Then .VlSeguro = CDec(objdr("Vl_Seguro")) Else .VlSeguro = Nothing
                    If Not objdr("Vl_Total") Is DBNull.Value Then .VlTotal = CDec(objdr("Vl_Total")) Else .VlTotal = Nothing
                    If Not objdr("Vl_TotProd") Is DBNull.Value Then .VlTotProd = CDec(objdr("Vl_TotProd")) Else .VlTotProd = Nothing
                    If Not objdr("Nm_Fornecedor") Is DBNull.Value Then .NmFornecedor = CStr(objdr("Nm_Fornecedor")) Else .NmFornecedor = String.Empty

                    ' Reading a column by name throws if the result set lacks that column. Every
                    ' name used here must therefore be returned by the data layer's query.
                    If Not objdr("Ds_ChaveNfeOrigem") Is DBNull.Value Then .DsChaveNfeOrigem = CStr(objdr("Ds_ChaveNfeOrigem")) Else .DsChaveNfeOrigem = String.Empty
                    If Not objdr("Ds_MotivoRejeicao") Is DBNull.Value Then .DsMotivoRejeicao = CStr(objdr("Ds_MotivoRejeicao")) Else .DsMotivoRejeicao = String.Empty
                    If Not objdr("Ds_ProtocoloCancelamento") Is DBNull.Value Then .DsProtocoloCancelamento = CStr(objdr("Ds_ProtocoloCancelamento")) Else .DsProtocoloCancelamento = String.Empty
                    If Not objdr("Ds_ProtocoloNfe") Is DBNull.Value Then .DsProtocoloNfe = CStr(objdr("Ds_ProtocoloNfe")) Else .DsProtocoloNfe = String.Empty
                    If Not objdr("Ic_Cancelada") Is DBNull.Value Then .IcCancelada = CBool(objdr("Ic_Cancelada")) Else .IcCancelada = False
                    If Not objdr("Nm_Observacao") Is DBNull.Value Then .NmObservacao = CStr(objdr("Nm_Observacao")) Else .NmObservacao = String.Empty
                    If Not objdr("No_StatusNFe") Is DBNull.Value Then .NoStatusNFe = CInt(objdr("No_StatusNFe")) Else .NoStatusNFe = Nothing

                    If Not objdr("Vl_FCP") Is DBNull.Value Then .VlFCP = CDec(objdr("Vl_FCP")) Else .VlFCP = Nothing
                    If Not objdr("Vl_FCPST") Is DBNull.Value Then .VlFCPST = CDec(objdr("Vl_FCPST")) Else .VlFCPST = Nothing
                    If Not objdr("Vl_FCPSTRet") Is DBNull.Value Then .VlFCPSTRet = CDec(objdr("Vl_FCPSTRet")) Else .VlFCPSTRet = Nothing

                    If Not objdr("Nm_Transportador") Is DBNull.Value Then .NmTransportador = CStr(objdr("Nm_Transportador")) Else .NmTransportador = String.Empty
                    If Not objdr("Ds_MesAnoReferencia") Is DBNull.Value Then .DsMesAnoReferencia = CStr(objdr("Ds_MesAnoReferencia")) Else .DsMesAnoReferencia = String.Empty
                    ' The checksum defaults to 0 explicitly rather than Nothing. For an Integer
                    ' property this gives the same value.
                    If Not objdr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(objdr("No_CheckSum")) Else .NoCheckSum = 0
                End With

                ' The object is added only after all columns are mapped. An exception mid-row
                ' therefore never leaves a half-filled entry in a list the caller receives.
                ListaNotasEntrada.Add(objNotaEntradaBO)
            Loop
        Catch ex As Exception
            ' Any failure, including the permission error, propagates to the caller, and the
            ' partly built list is discarded.
            Throw ex
        Finally
            ' The Nothing guard is needed because objdr is still unset when the permission check
            ' or the data-layer call fails.
            If Not objdr Is Nothing Then
                objdr.Close()
            End If
        End Try
        ' The list follows the order in which the reader returned its rows. No sorting is applied
        ' here.
        Return ListaNotasEntrada
    End Function
#End Region



End Class
