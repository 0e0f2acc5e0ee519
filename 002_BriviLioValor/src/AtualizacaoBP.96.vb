' Deletes rows on the server database for tables whose removal is queued as synchronization
' entries, with one private function per table and the same sequence in each. A function splits
' the entry's DsChave on semicolons into the key parts its table needs. It then loads the row
' through a BP built on ServidorBDados and usuarioVO, rebinds the row to that BP's BDados, calls
' _consultar, sets IcSincronizando and calls _excluir. The local synchronization entry is removed
' only after those steps finish, or when no row comes back. Any exception instead raises Andamento
' with an error status, writes the text error log, returns False and leaves the entry in place.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Deletes the server TransferenciaBanco row named by a two-part key, then drops the local
    ''' queue entry. Returns True when the row was deleted or no row came back, and False when any
    ''' step threw. QtTotalDeRegistro and QtRegistroProcessado only fill the Andamento error event;
    ''' no counter is changed here.
    ''' </summary>
    Private Function _excluirTransferenciaBancoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TransferenciaBancoBP As New TransferenciaBancoBP(ServidorBDados, usuarioVO)
            ' This object is replaced by whatever _obter returns, so the instance built here is
            ' never the one that gets deleted.
            Dim TransferenciaBancoBD As New TransferenciaBancoBO(TransferenciaBancoBP.BDados)
            ' DsChave is read as empresa;id. A key of "1;57" splits to {"1","57"}, giving
            ' IdEmpresaLocal "1" and IdTransferenciaBanco "57". A key with no semicolon makes
            ' vDsChave(1) throw, which lands in the Catch and returns False. A DsChave of Nothing
            ' also throws here.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTransferenciaBanco As String = vDsChave(1)
            TransferenciaBancoBD = TransferenciaBancoBP._obter(IdEmpresaLocal, IdTransferenciaBanco)
            ' When _obter yields Nothing, the delete is skipped, but the queue entry is still
            ' cleared and True is returned.
            If TransferenciaBancoBD IsNot Nothing Then
                ' Rebinds the returned object to the same BDados the BP used for the lookup,
                ' before _consultar and _excluir run on it.
                TransferenciaBancoBD.DefinirBDados(TransferenciaBancoBP.BDados)
                ' Every function in this file uses the same order: consult, set IcSincronizando,
                ' delete. Keep that order when adding a table.
                TransferenciaBancoBD._consultar()
                TransferenciaBancoBD.IcSincronizando = True
                TransferenciaBancoBD._excluir()
            End If
            ' Reached only when nothing above threw, so a failed server delete leaves the local
            ' entry queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failure as an error. The table name is in the text, and the counts are
            ' passed through exactly as received.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TransferenciaBanco", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Writes the full exception to the text log under the Sincronizacao category.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TransferenciaAlmoxarifado, with a two-part key of empresa and transfer id.
    ''' </summary>
    Private Function _excluirTransferenciaAlmoxarifadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TransferenciaAlmoxarifadoBP As New TransferenciaAlmoxarifadoBP(ServidorBDados, usuarioVO)
            Dim TransferenciaAlmoxarifadoBD As New TransferenciaAlmoxarifadoBO(TransferenciaAlmoxarifadoBP.BDados)
            ' For "3;12", IdEmpresaLocal is "3" and IdTransferenciaAlmoxarifado is "12". Both stay
            ' strings and are passed to _obter without conversion.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTransferenciaAlmoxarifado As String = vDsChave(1)
            TransferenciaAlmoxarifadoBD = TransferenciaAlmoxarifadoBP._obter(IdEmpresaLocal, IdTransferenciaAlmoxarifado)
            If TransferenciaAlmoxarifadoBD IsNot Nothing Then
                TransferenciaAlmoxarifadoBD.DefinirBDados(TransferenciaAlmoxarifadoBP.BDados)
                TransferenciaAlmoxarifadoBD._consultar()
                TransferenciaAlmoxarifadoBD.IcSincronizando = True
                TransferenciaAlmoxarifadoBD._excluir()
            End If
            ' If this call itself throws, the server row is already gone, yet the function returns
            ' False and the entry stays queued.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TransferenciaAlmoxarifado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TransacaoTEF, keyed by empresa and transaction id.
    ''' </summary>
    Private Function _excluirTransacaoTEFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TransacaoTEFBP As New TransacaoTEFBP(ServidorBDados, usuarioVO)
            Dim TransacaoTEFBD As New TransacaoTEFBO(TransacaoTEFBP.BDados)
            ' Parts after the second are ignored. For "2;900;x", only "2" and "900" are used.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTransacaoTEF As String = vDsChave(1)
            TransacaoTEFBD = TransacaoTEFBP._obter(IdEmpresaLocal, IdTransacaoTEF)
            If TransacaoTEFBD IsNot Nothing Then
                TransacaoTEFBD.DefinirBDados(TransacaoTEFBP.BDados)
                TransacaoTEFBD._consultar()
                TransacaoTEFBD.IcSincronizando = True
                TransacaoTEFBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TransacaoTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoVenda, with a two-part empresa;id key.
    ''' </summary>
    Private Function _excluirTipoVendaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoVendaBP As New TipoVendaBP(ServidorBDados, usuarioVO)
            Dim TipoVendaBD As New TipoVendaBO(TipoVendaBP.BDados)
            ' An empty DsChave splits to a single empty string, so vDsChave(1) throws and the
            ' function returns False.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTipoVenda As String = vDsChave(1)
            TipoVendaBD = TipoVendaBP._obter(IdEmpresaLocal, IdTipoVenda)
            If TipoVendaBD IsNot Nothing Then
                TipoVendaBD.DefinirBDados(TipoVendaBP.BDados)
                TipoVendaBD._consultar()
                TipoVendaBD.IcSincronizando = True
                TipoVendaBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoVenda", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoSangria, with a two-part empresa;id key.
    ''' </summary>
    Private Function _excluirTipoSangriaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoSangriaBP As New TipoSangriaBP(ServidorBDados, usuarioVO)
            Dim TipoSangriaBD As New TipoSangriaBO(TipoSangriaBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTipoSangria As String = vDsChave(1)
            TipoSangriaBD = TipoSangriaBP._obter(IdEmpresaLocal, IdTipoSangria)
            ' A missing row still counts as success; only an exception keeps the entry.
            If TipoSangriaBD IsNot Nothing Then
                TipoSangriaBD.DefinirBDados(TipoSangriaBP.BDados)
                TipoSangriaBD._consultar()
                TipoSangriaBD.IcSincronizando = True
                TipoSangriaBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoSangria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoSaidaCheque, whose key has a single part and no empresa.
    ''' </summary>
    Private Function _excluirTipoSaidaChequeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoSaidaChequeBP As New TipoSaidaChequeBP(ServidorBDados, usuarioVO)
            Dim TipoSaidaChequeBD As New TipoSaidaChequeBO(TipoSaidaChequeBP.BDados)
            ' Only vDsChave(0) is read. A key of "7" gives IdTipoSaidaCheque "7", and "7;1" still
            ' uses just "7". An empty DsChave does not throw here; it yields an empty id, which is
            ' passed to _obter.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTipoSaidaCheque As String = vDsChave(0)
            ' Uses the one-argument _obter, matching the single-part key.
            TipoSaidaChequeBD = TipoSaidaChequeBP._obter(IdTipoSaidaCheque)
            If TipoSaidaChequeBD IsNot Nothing Then
                TipoSaidaChequeBD.DefinirBDados(TipoSaidaChequeBP.BDados)
                TipoSaidaChequeBD._consultar()
                TipoSaidaChequeBD.IcSincronizando = True
                TipoSaidaChequeBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoSaidaCheque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoRecebimentoIntegracao, with a single-part key.
    ''' </summary>
    Private Function _excluirTipoRecebimentoIntegracaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoIntegracaoBP As New TipoRecebimentoIntegracaoBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoIntegracaoBD As New TipoRecebimentoIntegracaoBO(TipoRecebimentoIntegracaoBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTipoRecebimentoIntegracao As String = vDsChave(0)
            ' The key is passed to _obter exactly as split, with no trimming, so a key with
            ' surrounding spaces is looked up with those spaces.
            TipoRecebimentoIntegracaoBD = TipoRecebimentoIntegracaoBP._obter(IdTipoRecebimentoIntegracao)
            If TipoRecebimentoIntegracaoBD IsNot Nothing Then
                TipoRecebimentoIntegracaoBD.DefinirBDados(TipoRecebimentoIntegracaoBP.BDados)
                TipoRecebimentoIntegracaoBD._consultar()
                TipoRecebimentoIntegracaoBD.IcSincronizando = True
                TipoRecebimentoIntegracaoBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoRecebimentoIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoRecebimentoECF, with a single-part key.
    ''' </summary>
    Private Function _excluirTipoRecebimentoECFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoECFBP As New TipoRecebimentoECFBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoECFBD As New TipoRecebimentoECFBO(TipoRecebimentoECFBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTipoRecebimentoECF As String = vDsChave(0)
            TipoRecebimentoECFBD = TipoRecebimentoECFBP._obter(IdTipoRecebimentoECF)
            If TipoRecebimentoECFBD IsNot Nothing Then
                TipoRecebimentoECFBD.DefinirBDados(TipoRecebimentoECFBP.BDados)
                TipoRecebimentoECFBD._consultar()
                TipoRecebimentoECFBD.IcSincronizando = True
                TipoRecebimentoECFBD._excluir()
            End If
            ' The queue entry is removed by IdSincronizacao, not by the table key, so it goes even
            ' when _obter found nothing.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoRecebimentoECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoRecebimentoAceitoEmTipoVenda, the only function here with a three-part
    ''' key.
    ''' </summary>
    Private Function _excluirTipoRecebimentoAceitoEmTipoVendaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoAceitoEmTipoVendaBP As New TipoRecebimentoAceitoEmTipoVendaBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoAceitoEmTipoVendaBD As New TipoRecebimentoAceitoEmTipoVendaBO(TipoRecebimentoAceitoEmTipoVendaBP.BDados)
            ' The key is read as empresa;tipo recebimento;tipo venda. For "1;4;2", IdEmpresa is
            ' "1", IdTipoRecebimento is "4" and IdTipoVenda is "2". A two-part key makes
            ' vDsChave(2) throw and the function returns False.
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresa As String = vDsChave(0)
            Dim IdTipoRecebimento As String = vDsChave(1)
            Dim IdTipoVenda As String = vDsChave(2)
            ' The arguments go to _obter in the same order the key parts are split, so the
            ' producer of DsChave must keep that order.
            TipoRecebimentoAceitoEmTipoVendaBD = TipoRecebimentoAceitoEmTipoVendaBP._obter(IdEmpresa, IdTipoRecebimento, IdTipoVenda)
            If TipoRecebimentoAceitoEmTipoVendaBD IsNot Nothing Then
                TipoRecebimentoAceitoEmTipoVendaBD.DefinirBDados(TipoRecebimentoAceitoEmTipoVendaBP.BDados)
                TipoRecebimentoAceitoEmTipoVendaBD._consultar()
                TipoRecebimentoAceitoEmTipoVendaBD.IcSincronizando = True
                TipoRecebimentoAceitoEmTipoVendaBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoRecebimentoAceitoEmTipoVenda", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoRecebimento, with a two-part empresa;id key.
    ''' </summary>
    Private Function _excluirTipoRecebimentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoBP As New TipoRecebimentoBP(ServidorBDados, usuarioVO)
            Dim TipoRecebimentoBD As New TipoRecebimentoBO(TipoRecebimentoBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            ' For "5;3", IdEmpresaLocal is "5" and IdTipoRecebimento is "3".
            Dim IdEmpresaLocal As String = vDsChave(0)
            Dim IdTipoRecebimento As String = vDsChave(1)
            TipoRecebimentoBD = TipoRecebimentoBP._obter(IdEmpresaLocal, IdTipoRecebimento)
            If TipoRecebimentoBD IsNot Nothing Then
                TipoRecebimentoBD.DefinirBDados(TipoRecebimentoBP.BDados)
                TipoRecebimentoBD._consultar()
                TipoRecebimentoBD.IcSincronizando = True
                TipoRecebimentoBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoParametroEmpresaUsuaria, with a single-part key.
    ''' </summary>
    Private Function _excluirTipoParametroEmpresaUsuariaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoParametroEmpresaUsuariaBP As New TipoParametroEmpresaUsuariaBP(ServidorBDados, usuarioVO)
            Dim TipoParametroEmpresaUsuariaBD As New TipoParametroEmpresaUsuariaBO(TipoParametroEmpresaUsuariaBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTipoParametroEmpresaUsuaria As String = vDsChave(0)
            ' Extra key parts are ignored, so "9;0" looks up "9".
            TipoParametroEmpresaUsuariaBD = TipoParametroEmpresaUsuariaBP._obter(IdTipoParametroEmpresaUsuaria)
            If TipoParametroEmpresaUsuariaBD IsNot Nothing Then
                TipoParametroEmpresaUsuariaBD.DefinirBDados(TipoParametroEmpresaUsuariaBP.BDados)
                TipoParametroEmpresaUsuariaBD._consultar()
                TipoParametroEmpresaUsuariaBD.IcSincronizando = True
                TipoParametroEmpresaUsuariaBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoParametroEmpresaUsuaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoNF, with a two-part empresa;id key.
    ''' </summary>
    Private Function _excluirTipoNFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoNFBP As New TipoNFBP(ServidorBDados, usuarioVO)
            Dim TipoNFBD As New TipoNFBO(TipoNFBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaLocal As String = vDsChave(0)
            ' For "1;8", IdTipoNF is "8". A key without a second part throws and is reported
            ' through Andamento.
            Dim IdTipoNF As String = vDsChave(1)
            TipoNFBD = TipoNFBP._obter(IdEmpresaLocal, IdTipoNF)
            If TipoNFBD IsNot Nothing Then
                TipoNFBD.DefinirBDados(TipoNFBP.BDados)
                TipoNFBD._consultar()
                TipoNFBD.IcSincronizando = True
                TipoNFBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoNF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoMovimentoKardex, with a single-part key.
    ''' </summary>
    Private Function _excluirTipoMovimentoKardexServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoMovimentoKardexBP As New TipoMovimentoKardexBP(ServidorBDados, usuarioVO)
            Dim TipoMovimentoKardexBD As New TipoMovimentoKardexBO(TipoMovimentoKardexBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            Dim IdTipoMovimentoKardex As String = vDsChave(0)
            TipoMovimentoKardexBD = TipoMovimentoKardexBP._obter(IdTipoMovimentoKardex)
            If TipoMovimentoKardexBD IsNot Nothing Then
                TipoMovimentoKardexBD.DefinirBDados(TipoMovimentoKardexBP.BDados)
                TipoMovimentoKardexBD._consultar()
                TipoMovimentoKardexBD.IcSincronizando = True
                TipoMovimentoKardexBD._excluir()
            End If
            ' Runs whether or not a row was found, as long as _consultar and _excluir did not
            ' throw.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoMovimentoKardex", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same sequence for TipoLogradouro, with a single-part key.
    ''' </summary>
    Private Function _excluirTipoLogradouroServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoLogradouroBP As New TipoLogradouroBP(ServidorBDados, usuarioVO)
            Dim TipoLogradouroBD As New TipoLogradouroBO(TipoLogradouroBP.BDados)
            Dim vDsChave() As String = SincronizacaoBO.DsChave.Split(";")
            ' Only the first part of DsChave is used as the id.
            Dim IdTipoLogradouro As String = vDsChave(0)
            TipoLogradouroBD = TipoLogradouroBP._obter(IdTipoLogradouro)
            If TipoLogradouroBD IsNot Nothing Then
                TipoLogradouroBD.DefinirBDados(TipoLogradouroBP.BDados)
                TipoLogradouroBD._consultar()
                TipoLogradouroBD.IcSincronizando = True
                TipoLogradouroBD._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' As in every function here, the message names the table so the caller can tell which
            ' delete failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoLogradouro", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

#End Region

End Class
