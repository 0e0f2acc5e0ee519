' Reads, lists and deletes the receipt records tied to an outgoing invoice, where each invoice is
' keyed by user-person code, invoice type and invoice number. The public methods open the shared
' BDados connection, delegate to a Friend method of the same name and close the connection in
' Finally. _consultarRecebimentoNotaSaida does the real reading: it gets a DAL from
' FabricaDeDados, runs its query and maps every row into a RecebimentoNotaSaidaBO bound to the
' same BDados. Both delete overloads follow the same order on each record: load it with
' _consultar, then remove it with _excluir.
Imports System.Data.Common
Imports NReco.PdfGenerator
Imports PdfiumViewer
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.OFX
Imports DFe.Classes
Imports System.Xml.Serialization
Imports NFe.Classes.Informacoes.Detalhe
Imports NFe.Classes
Imports DFe.Utils
Imports System.Transactions
Imports proc = NFe.Classes.Protocolo
Imports FusionClass.Fusion
Imports System.Net.Mail
Imports MDFe.Classes.Informacoes.InfoTransporteSeguro
Imports REINF.Classes
Imports System.IO.Packaging
Imports System.Xml.Serialization.XmlSerializer
Imports MDFe.Classes.Retorno.retMDFe
Imports MDFe.Classes.Flags
Imports MDFe.Classes.Informacoes.InfoModal.InfoModalRodoviario
Imports MDFe.Classes.Informacoes.Duplicata
Imports MDFe.Classes.Informacoes.InfoModal
Imports MDFe.Classes.Informacoes.Lacre
Imports MDFe.Classes.Informacoes.InfoDoc
Imports MDFe.Classes.Suporte
Imports MDFe.Classes.Informacoes.InfoCIOT
Imports MDFe.Classes.Informacoes
Imports MDFe.Classes.Informacoes.Veiculo
Imports MDFe.Classes.Informacoes.MunCarregarDescarregar
Imports DFe.Utils.Assinatura
Imports MDFe.Classes.Informacoes.Municipio
Imports MDFe.Classes.Informacoes.Pessoa
Imports MDFe.Classes.Informacoes.Rodoviario
Imports MDFe.Classes.Informacoes.Rodoviario.ValePedagio
Imports BriviLio.Valor.NFe.EstadoConfiguracao
Imports PDV.Classes
Imports BriviLio.Valor.Controlador.Utils
Imports MDFe.Classes.Informacoes.InfoModal.InfoFerroviario
Imports MDFe.Classes.Informacoes.InfoModal.InfoFerroviario.DetVag
Imports BriviLio.Valor.DataIntegController.DataIntegAdapter

Partial Public Class NotaSaidaBP


    ''' <summary>
    ''' Returns every receipt of one invoice. The connection is opened here, and
    ''' _consultarRecebimentoNotaSaida opens and closes it again on its own, so this Finally's
    ''' FecharConexao runs after the inner one on both the success and the failure path.
    ''' </summary>
    Public Function ConsultarRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As List(Of RecebimentoNotaSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            Return Me._consultarRecebimentoNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Fetches a single receipt, selected by the fourth key part NoRecebimento on top of the three
    ''' invoice keys. The connection is held open only around the call to
    ''' _obterRecebimentoNotaSaida.
    ''' </summary>
    Public Function ObterRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoRecebimento As Integer) As RecebimentoNotaSaidaBO
        Try
            Me.BDados.AbrirConexao()
            Return Me._obterRecebimentoNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Persists the given object through its own _salvar and returns the same instance it received.
    ''' Unlike the public methods, this method does not open or close BDados, so the caller must
    ''' have the connection ready and close it afterwards.
    ''' </summary>
    Friend Function _salvarRecebimentoNotaSaida(ByVal RecebimentoNotaSaidaBO As RecebimentoNotaSaidaBO) As RecebimentoNotaSaidaBO
        With RecebimentoNotaSaidaBO
            ._salvar()
        End With
        Return RecebimentoNotaSaidaBO
    End Function

    ''' <summary>
    ''' Deletes one receipt by its full four-part key. The object is built on this class's BDados,
    ''' so the load and the delete run on the caller's connection. CByte(CdTipoNF) throws an
    ''' OverflowException for any type code outside 0 to 255 before any database work starts.
    ''' </summary>
    Friend Sub _excluirRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoRecebimento As Integer)
        Dim RecebimentoNotaSaidaBO As New RecebimentoNotaSaidaBO(Me.BDados)
        With RecebimentoNotaSaidaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoNF = CByte(CdTipoNF)
            .NoNota = NoNota
            .NoRecebimento = NoRecebimento
            ' The record is loaded with _consultar before _excluir is called, the same
            ' load-then-delete order the bulk overload below uses for each item.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Deletes every receipt of one invoice. It relies on _consultarRecebimentoNotaSaida, so a zero
    ''' value in any of the three keys raises that method's exception and nothing is deleted. An
    ''' invoice with no receipts yields an empty list, and the loop simply does nothing.
    ''' </summary>
    Friend Sub _excluirRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        ' The list is fully built and its data reader already closed before the loop starts, so
        ' each delete runs with no reader still open on the connection.
        For Each itm In Me._consultarRecebimentoNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)
            With itm
                ' Each item already got Me.BDados in its constructor when the list was built. This
                ' call sets it again just before the load and the delete.
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Builds the receipt list for one invoice by reading DAL rows one by one. The three keys are
    ''' checked in order and the first zero one raises its error. For example, with CdPessoaUsuaria
    ''' = 5, CdTipoNF = 0 and NoNota = 0, the message names CdTipoNF, because that check comes
    ''' before the one for NoNota.
    ''' </summary>
    Friend Function _consultarRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer) As List(Of RecebimentoNotaSaidaBO)
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código CdTipoNF para pesquisa")
        End If
        If NoNota = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código NoNota para pesquisa")
        End If
        ' The DAL instance comes from the factory and is used only for the single query below.
        Dim dal = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL
        ' The reader starts as Nothing so that the Finally block can tell whether the query ever
        ' returned one before trying to close it.
        Dim dr As DbDataReader = Nothing
        Dim lista As New List(Of RecebimentoNotaSaidaBO)
        Try
            Me.BDados.AbrirConexao()
            With dal
                ' CdTipoNF is narrowed to a Byte for the DAL call, and the fifth argument is
                ' passed as 0.
                dr = ._consultar(Me.BDados, CdPessoaUsuaria, CByte(CdTipoNF), NoNota, 0)
                Do While dr.Read
                    ' Every row gets a fresh object bound to the same BDados. Callers such as the
                    ' delete overload can therefore call _consultar and _excluir on it directly.
                    Dim obj As New RecebimentoNotaSaidaBO(Me.BDados)
                    With obj
                        ' Every column follows the same rule: a non-null value is converted with
                        ' CInt, CByte, CStr, CDate, CBool, CDec or CLng, and DBNull is replaced by
                        ' a default. Text columns get String.Empty, and all other columns get
                        ' Nothing, which takes the default value of the property's type.
                        If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                            .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not dr("Cd_TipoNF") Is System.DBNull.Value Then
                            ' Cd_TipoNF is converted with CByte, so a stored value above 255
                            ' raises an OverflowException and aborts the whole list.
                            .CdTipoNF = CByte(dr("Cd_TipoNF"))
                        Else
                            .CdTipoNF = Nothing
                        End If
                        If Not dr("No_Nota") Is System.DBNull.Value Then
                            .NoNota = CInt(dr("No_Nota"))
                        Else
                            .NoNota = Nothing
                        End If
                        If Not dr("Cd_AgenciaRec") Is System.DBNull.Value Then
                            .CdAgenciaRec = CInt(dr("Cd_AgenciaRec"))
                        Else
                            .CdAgenciaRec = Nothing
                        End If
                        If Not dr("Cd_BancoRec") Is System.DBNull.Value Then
                            .CdBancoRec = CInt(dr("Cd_BancoRec"))
                        Else
                            .CdBancoRec = Nothing
                        End If
                        If Not dr("Cd_Caixa") Is System.DBNull.Value Then
                            .CdCaixa = CInt(dr("Cd_Caixa"))
                        Else
                            .CdCaixa = Nothing
                        End If
                        ' The text columns use String.Empty rather than Nothing for DBNull. Code
                        ' that reads these properties therefore sees an empty string, not a null
                        ' reference, when the column was null.
                        If Not dr("Cd_CgcCpf0") Is System.DBNull.Value Then
                            .CdCgcCpf0 = CStr(dr("Cd_CgcCpf0"))
                        Else
                            .CdCgcCpf0 = String.Empty
                        End If
                        If Not dr("Cd_CgcCpf1") Is System.DBNull.Value Then
                            .CdCgcCpf1 = CStr(dr("Cd_CgcCpf1"))
                        Else
                            .CdCgcCpf1 = String.Empty
                        End If
                        If Not dr("Cd_Cmc7Rec") Is System.DBNull.Value Then
                            .CdCmc7Rec = CStr(dr("Cd_Cmc7Rec"))
                        Else
                            .CdCmc7Rec = String.Empty
                        End If
                        If Not dr("Cd_ContaAReceber") Is System.DBNull.Value Then
                            .CdContaAReceber = CInt(dr("Cd_ContaAReceber"))
                        Else
                            .CdContaAReceber = Nothing
                        End If
                        If Not dr("Cd_ContaRec") Is System.DBNull.Value Then
                            .CdContaRec = CStr(dr("Cd_ContaRec"))
                        Else
                            .CdContaRec = String.Empty
                        End If
                        ' Cd_PessoaUsuaria is read a second time here and gives the property the
                        ' same value that was already assigned at the top of the block.
                        If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                            .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria"))
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not dr("Cd_SequencialCartaFrete") Is System.DBNull.Value Then
                            .CdSequencialCartaFrete = CInt(dr("Cd_SequencialCartaFrete"))
                        Else
                            .CdSequencialCartaFrete = Nothing
                        End If
                        If Not dr("Cd_Tipo0") Is System.DBNull.Value Then
                            .CdTipo0 = CInt(dr("Cd_Tipo0"))
                        Else
                            .CdTipo0 = Nothing
                        End If
                        If Not dr("Cd_Tipo1") Is System.DBNull.Value Then
                            .CdTipo1 = CInt(dr("Cd_Tipo1"))
                        Else
                            .CdTipo1 = Nothing
                        End If
                        If Not dr("Cd_TipoRecebimento") Is System.DBNull.Value Then
                            .CdTipoRecebimento = CInt(dr("Cd_TipoRecebimento"))
                        Else
                            .CdTipoRecebimento = Nothing
                        End If
                        If Not dr("Dt_Lancamento") Is System.DBNull.Value Then
                            ' The date columns use CDate. For DBNull, Nothing leaves the default
                            ' date of the property's type.
                            .DtLancamento = CDate(dr("Dt_Lancamento"))
                        Else
                            .DtLancamento = Nothing
                        End If
                        If Not dr("Dt_Recebimento") Is System.DBNull.Value Then
                            .DtRecebimento = CDate(dr("Dt_Recebimento"))
                        Else
                            .DtRecebimento = Nothing
                        End If
                        If Not dr("Ic_AjusteTipoRecebimento") Is System.DBNull.Value Then
                            ' The flag columns use CBool. A null flag becomes Nothing, which for a
                            ' Boolean property reads as False, so a null flag cannot be told apart
                            ' from a stored false one.
                            .IcAjusteTipoRecebimento = CBool(dr("Ic_AjusteTipoRecebimento"))
                        Else
                            .IcAjusteTipoRecebimento = Nothing
                        End If
                        If Not dr("Ic_Depositado") Is System.DBNull.Value Then
                            .IcDepositado = CBool(dr("Ic_Depositado"))
                        Else
                            .IcDepositado = Nothing
                        End If
                        If Not dr("Ic_Recebido") Is System.DBNull.Value Then
                            .IcRecebido = CBool(dr("Ic_Recebido"))
                        Else
                            .IcRecebido = Nothing
                        End If
                        If Not dr("Ic_Suprimento") Is System.DBNull.Value Then
                            .IcSuprimento = CBool(dr("Ic_Suprimento"))
                        Else
                            .IcSuprimento = Nothing
                        End If
                        If Not dr("Nm_IdDocumentoRec") Is System.DBNull.Value Then
                            .NmIdDocumentoRec = CStr(dr("Nm_IdDocumentoRec"))
                        Else
                            .NmIdDocumentoRec = String.Empty
                        End If
                        If Not dr("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                            .NoLancamentoCaixaGeral = CInt(dr("No_LancamentoCaixaGeral"))
                        Else
                            .NoLancamentoCaixaGeral = Nothing
                        End If
                        If Not dr("No_LanCcBancaria") Is System.DBNull.Value Then
                            .NoLanCcBancaria = CInt(dr("No_LanCcBancaria"))
                        Else
                            .NoLanCcBancaria = Nothing
                        End If
                        If Not dr("No_Recebimento") Is System.DBNull.Value Then
                            .NoRecebimento = CInt(dr("No_Recebimento"))
                        Else
                            .NoRecebimento = Nothing
                        End If
                        If Not dr("No_Sangria") Is System.DBNull.Value Then
                            .NoSangria = CInt(dr("No_Sangria"))
                        Else
                            .NoSangria = Nothing
                        End If
                        If Not dr("Qt_DiasAtraso") Is System.DBNull.Value Then
                            .QtDiasAtraso = CInt(dr("Qt_DiasAtraso"))
                        Else
                            .QtDiasAtraso = Nothing
                        End If
                        If Not dr("Tp_DocDebito") Is System.DBNull.Value Then
                            .TpDocDebito = CByte(dr("Tp_DocDebito"))
                        Else
                            .TpDocDebito = Nothing
                        End If
                        If Not dr("Tp_Operacao") Is System.DBNull.Value Then
                            .TpOperacao = CByte(dr("Tp_Operacao"))
                        Else
                            .TpOperacao = Nothing
                        End If
                        If Not dr("Tx_MoraRec") Is System.DBNull.Value Then
                            ' The rate and amount columns (Tx_MoraRec, Vl_Amortizacao,
                            ' Vl_JurosRec, Vl_Recebimento, and Vl_Tarifa below) go through CDec,
                            ' which keeps the exact decimal values without floating-point
                            ' rounding.
                            .TxMoraRec = CDec(dr("Tx_MoraRec"))
                        Else
                            .TxMoraRec = Nothing
                        End If
                        If Not dr("Vl_Amortizacao") Is System.DBNull.Value Then
                            .VlAmortizacao = CDec(dr("Vl_Amortizacao"))
                        Else
                            .VlAmortizacao = Nothing
                        End If
                        If Not dr("Vl_JurosRec") Is System.DBNull.Value Then
                            .VlJurosRec = CDec(dr("Vl_JurosRec"))
                        Else
                            .VlJurosRec = Nothing
                        End If
                        If Not dr("Vl_Recebimento") Is System.DBNull.Value Then
                            .VlRecebimento = CDec(dr("Vl_Recebimento"))
                        Else
                            .VlRecebimento = Nothing
                        End If
                        If Not dr("Cd_Funcionario") Is System.DBNull.Value Then
                            .CdFuncionario = CInt(dr("Cd_Funcionario"))
                        Else
                            .CdFuncionario = Nothing
                        End If
                        ' The employee name, receipt-type name and origin columns are read by the
                        ' same null rule as the stored fields, so the DAL query must return every
                        ' column named here. Any name missing from the result set makes the reader
                        ' throw on the first row.
                        If Not dr("Nm_Funcionario") Is System.DBNull.Value Then
                            .NmFuncionario = CStr(dr("Nm_Funcionario"))
                        Else
                            .NmFuncionario = String.Empty
                        End If
                        If Not dr("OrigemRecebimento") Is System.DBNull.Value Then
                            .OrigemRecebimento = CStr(dr("OrigemRecebimento"))
                        Else
                            .OrigemRecebimento = String.Empty
                        End If
                        If Not dr("Nm_TipoRecebimento") Is System.DBNull.Value Then
                            .NmTipoRecebimento = CStr(dr("Nm_TipoRecebimento"))
                        Else
                            .NmTipoRecebimento = String.Empty
                        End If
                        If Not dr("Ds_Abertura") Is System.DBNull.Value Then
                            .DsAbertura = CStr(dr("Ds_Abertura"))
                        Else
                            .DsAbertura = String.Empty
                        End If
                        If Not dr("No_Sequencial") Is System.DBNull.Value Then
                            .NoSequencial = CStr(dr("No_Sequencial"))
                        Else
                            .NoSequencial = String.Empty
                        End If
                        If Not dr("Ds_Autorizacao") Is System.DBNull.Value Then
                            .DsAutorizacao = CStr(dr("Ds_Autorizacao"))
                        Else
                            .DsAutorizacao = String.Empty
                        End If
                        If Not dr("Cd_BandeiraCartao") Is System.DBNull.Value Then
                            .CdBandeiraCartao = CInt(dr("Cd_BandeiraCartao"))
                        Else
                            .CdBandeiraCartao = Nothing
                        End If
                        If Not dr("Qt_Parcelas") Is System.DBNull.Value Then
                            .QtParcelas = CInt(dr("Qt_Parcelas"))
                        Else
                            .QtParcelas = Nothing
                        End If
                        If Not dr("Qt_PrazoRecebimento") Is System.DBNull.Value Then
                            .QtPrazoRecebimento = CInt(dr("Qt_PrazoRecebimento"))
                        Else
                            .QtPrazoRecebimento = Nothing
                        End If
                        If Not dr("Cd_CaixaOrigem") Is System.DBNull.Value Then
                            .CdCaixaOrigem = CInt(dr("Cd_CaixaOrigem"))
                        Else
                            .CdCaixaOrigem = Nothing
                        End If
                        If Not dr("Vl_Tarifa") Is System.DBNull.Value Then
                            .VlTarifa = CDec(dr("Vl_Tarifa"))
                        Else
                            .VlTarifa = Nothing
                        End If
                        If Not dr("No_Transacao") Is System.DBNull.Value Then
                            ' No_Transacao is the one column read with CLng, so it holds a 64-bit
                            ' value instead of the Int32 that CInt produces for the other code
                            ' columns.
                            .NoTransacao = CLng(dr("No_Transacao"))
                        Else
                            .NoTransacao = Nothing
                        End If
                        If Not dr("No_TipoBandeiraCartao") Is System.DBNull.Value Then
                            .NoTipoBandeiraCartao = CInt(dr("No_TipoBandeiraCartao"))
                        Else
                            .NoTipoBandeiraCartao = Nothing
                        End If
                    End With
                    ' The object joins the list only after every column has been mapped. A failed
                    ' conversion in any column therefore leaves that row out and ends the method
                    ' through the Catch.
                    lista.Add(obj)
                Loop
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' This cleanup runs on success and on failure alike: the connection is closed first,
            ' and then the reader, if the query returned one.
            Me.BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
        ' When no rows match, the result is an empty list, never Nothing, so callers can loop over
        ' it without a null check.
        Return lista
    End Function
End Class
