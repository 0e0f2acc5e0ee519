' Every caixa consistency fix-up, check and query here is forwarded to the data-access layer,
' passing the class's shared BDados so each call runs on the same database context as the rest of
' CaixaBP. Each method builds a fresh ICaixaDAL through FabricaDeDados, so no DAL state is kept
' between calls. Only two methods do more than forward: one joins divergence texts from a reader
' into a single comma-prefixed string, and the other copies one row of totals into a
' TotalRecebidoPorCaixaVO, turning database nulls into zero. Both close their reader in a Finally
' block, whether or not reading fails.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.VO
Imports BriviLio.Valor.Comum.DTO
Imports BriviLio.Valor.Comum.BO
Imports BriviLio.Valor.DFe.BO
Imports BriviLio.Valor.Controlador.Seguranca
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json

Partial Public Class CaixaBP

#Region "Events"
    Public Delegate Sub AndamentoCaixaEventHandler(ByVal DsAndamento As String)
#End Region


    ''' <summary>
    ''' Each fix-up method takes the same key pair (CdPessoaUsuaria, CdCaixa) and returns nothing,
    ''' so its whole effect is what the DAL routine of the same name writes through BDados. Any
    ''' exception from the DAL reaches the caller unchanged.
    ''' </summary>
    Private Sub _corrigeAbastecimentoBaixadoComoPendente(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeAbastecimentoBaixadoComoPendente(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub


    Private Sub _corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeRecebimentoPosSitefDeAbastecimentoNaoVinculadoANfce(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Private Sub _corrigeFormaDeRecebimentoEletronico(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeFormaDeRecebimentoEletronico(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Private Sub _corrigeAbastecimentoVinculadoRecebimentoEmDinheiro(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeAbastecimentoVinculadoRecebimentoEmDinheiro(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Private Sub _vincularPreRecebimentoTefNaoUtilizado(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._vincularPreRecebimentoTefNaoUtilizado(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Private Sub _corrigeRecebimentoPosSitefNaoVinculadoANfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeRecebimentoPosSitefNaoVinculadoANfce(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    Private Sub _corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer)
        FabricaDeDados.FabricarCaixaDAL()._corrigeRecebimentoPosSitefNaoRelacionadoAbastecimentoNaoVinculadoANfce(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Sub

    ''' <summary>
    ''' The integer comes back from the DAL untouched; no check or conversion happens at this level.
    ''' </summary>
    Private Function _verificarSeExisteTipoRecebimentoSITEF(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
        Return FabricaDeDados.FabricarCaixaDAL()._verificarSeExisteTipoRecebimentoSITEF(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    ''' <summary>
    ''' Builds one text from every non-null Ds_Divergencia value the DAL reader yields, in reader
    ''' order.
    ''' </summary>
    Private Function _validacaoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Dim objCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim rdr As DbDataReader = Nothing
        ' Starting empty means a caixa with no divergences, or a Nothing reader, yields an empty
        ' string.
        Dim strDivergencias As String = String.Empty

        Try
            rdr = objCaixaDAL._validacaoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
            If Not rdr Is Nothing Then
                Do While rdr.Read
                    ' Rows with a null Ds_Divergencia are skipped, so they add no empty entries
                    ' between commas.
                    If Not rdr.Item("Ds_Divergencia") Is DBNull.Value Then
                        ' The separator goes before each item, so the result carries a leading
                        ' comma. For example, rows "A", null and "B" produce ",A,B".
                        strDivergencias = strDivergencias + "," + rdr.Item("Ds_Divergencia").ToString
                    End If
                Loop
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader stays Nothing if the DAL call itself threw, hence the check before
            ' closing. Otherwise it is closed on both the success path and the error path.
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
        End Try

        Return strDivergencias
    End Function

    ''' <summary>
    ''' The pending-item text is produced entirely by the DAL; this layer adds no formatting or null
    ''' handling.
    ''' </summary>
    Private Function _consultarPreRecebimentoPendenteDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Return FabricaDeDados.FabricarCaixaDAL()._consultarPreRecebimentoPendenteDoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Private Function _consultarPreAbastecimentoPendenteDoCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As String
        Return FabricaDeDados.FabricarCaixaDAL()._consultarPreAbastecimentoPendenteDoCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    Private Function _verificarSeExisteNotaComAndamentoDiferenteDeConcluida(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As Integer
        Return FabricaDeDados.FabricarCaixaDAL()._verificarSeExisteNotaComAndamentoDiferenteDeConcluida(Me.BDados, CdPessoaUsuaria, CdCaixa)
    End Function

    ''' <summary>
    ''' NoSequencial is a Byte, so callers can only pass 0 to 255. The other three values are
    ''' forwarded exactly as given.
    ''' </summary>
    Private Function _obterNoCheckSum(ByVal CdFuncionario As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DtAbertura As DateTime, ByVal NoSequencial As Byte) As Integer
        Return FabricaDeDados.FabricarCaixaDAL()._obterNoCheckSum(Me.BDados, CdFuncionario, CdPessoaUsuaria, DtAbertura, NoSequencial)
    End Function

    ''' <summary>
    ''' Friend scope lets other classes in the same assembly read a caixa's totals.
    ''' </summary>
    Friend Function _obterTotalRecebidoPorCaixa(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As TotalRecebidoPorCaixaVO
        Dim objCaixaDAL As ICaixaDAL = FabricaDeDados.FabricarCaixaDAL()
        Dim rdr As DbDataReader = Nothing
        ' Created before the Try so that a query returning no rows still hands back an object,
        ' holding whatever values the VO's constructor sets.
        Dim totais As New TotalRecebidoPorCaixaVO

        Try
            rdr = objCaixaDAL._obterTotalRecebidoPorCaixa(Me.BDados, CdPessoaUsuaria, CdCaixa)
            ' Only the first row is read. Any further rows the DAL returns are ignored.
            If rdr.Read Then
                With totais
                    ' The same pattern repeats for all fifteen columns: a database null becomes 0,
                    ' and any other value goes through CDec. CDec throws if the column holds
                    ' something not convertible to Decimal.
                    If Not rdr.Item("Vl_TotServicos") Is DBNull.Value Then
                        .VlTotServicos = CDec(rdr.Item("Vl_TotServicos"))
                    Else
                        .VlTotServicos = 0
                    End If

                    If Not rdr.Item("Vl_TotCombustiveisVend") Is DBNull.Value Then
                        .VlTotCombustiveisVend = CDec(rdr.Item("Vl_TotCombustiveisVend"))
                    Else
                        .VlTotCombustiveisVend = 0
                    End If

                    If Not rdr.Item("Vl_TotProdutosVend") Is DBNull.Value Then
                        .VlTotProdutosVend = CDec(rdr.Item("Vl_TotProdutosVend"))
                    Else
                        .VlTotProdutosVend = 0
                    End If

                    If Not rdr.Item("Vl_Suprimento") Is DBNull.Value Then
                        .VlSuprimento = CDec(rdr.Item("Vl_Suprimento"))
                    Else
                        .VlSuprimento = 0
                    End If

                    If Not rdr.Item("Vl_DescontoCF") Is DBNull.Value Then
                        .VlDescontoCF = CDec(rdr.Item("Vl_DescontoCF"))
                    Else
                        .VlDescontoCF = 0
                    End If

                    If Not rdr.Item("Vl_TotContasRec") Is DBNull.Value Then
                        .VlTotContasRec = CDec(rdr.Item("Vl_TotContasRec"))
                    Else
                        .VlTotContasRec = 0
                    End If

                    If Not rdr.Item("Vl_Recebimentos") Is DBNull.Value Then
                        .VlRecebimentos = CDec(rdr.Item("Vl_Recebimentos"))
                    Else
                        .VlRecebimentos = 0
                    End If

                    If Not rdr.Item("Vl_Vales") Is DBNull.Value Then
                        .VlVales = CDec(rdr.Item("Vl_Vales"))
                    Else
                        .VlVales = 0
                    End If

                    If Not rdr.Item("Vl_VendaCredito") Is DBNull.Value Then
                        .VlVendaCredito = CDec(rdr.Item("Vl_VendaCredito"))
                    Else
                        .VlVendaCredito = 0
                    End If

                    ' A null here becomes zero like the rest, so callers cannot tell a missing
                    ' value from a true zero.
                    If Not rdr.Item("Vl_AbastecimentosPendentes") Is DBNull.Value Then
                        .VlAbastecimentosPendentes = CDec(rdr.Item("Vl_AbastecimentosPendentes"))
                    Else
                        .VlAbastecimentosPendentes = 0
                    End If

                    If Not rdr.Item("Vl_TotCreditos") Is DBNull.Value Then
                        .VlTotCreditos = CDec(rdr.Item("Vl_TotCreditos"))
                    Else
                        .VlTotCreditos = 0
                    End If

                    If Not rdr.Item("Vl_TotDebitos") Is DBNull.Value Then
                        .VlTotDebitos = CDec(rdr.Item("Vl_TotDebitos"))
                    Else
                        .VlTotDebitos = 0
                    End If

                    ' The difference is taken as stored in the row. It is not recomputed here from
                    ' VlTotCreditos and VlTotDebitos, so it can disagree with them if the query
                    ' does.
                    If Not rdr.Item("Vl_Diferenca") Is DBNull.Value Then
                        .VlDiferenca = CDec(rdr.Item("Vl_Diferenca"))
                    Else
                        .VlDiferenca = 0
                    End If

                    If Not rdr.Item("Vl_TotalEntrega") Is DBNull.Value Then
                        .VlTotalEntrega = CDec(rdr.Item("Vl_TotalEntrega"))
                    Else
                        .VlTotalEntrega = 0
                    End If

                    If Not rdr.Item("Vl_AjusteSangria") Is DBNull.Value Then
                        .VlAjusteSangria = CDec(rdr.Item("Vl_AjusteSangria"))
                    Else
                        .VlAjusteSangria = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing happens in Finally so the reader is released even when CDec or a missing
            ' column raises an exception mid-row.
            If Not rdr Is Nothing Then
                rdr.Close()
            End If
        End Try

        ' Returned even when no row was read; callers get the constructor defaults in that case.
        Return totais
    End Function

End Class
