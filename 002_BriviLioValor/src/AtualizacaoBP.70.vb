' Mirrors deletions from a synchronization feed onto the local database, one private function per
' type table, all in the same shape. Each function receives a SincronizacaoBO whose DsChave holds
' the semicolon-separated key of the deleted row. It parses that key, loads the row through the
' table's BP, rebinds it to LocalBDados, refreshes it, flags it as synchronizing and deletes it.
' Then it removes the pending entry through _excluirSincronizacaoServidor. Failures are reported
' through the Andamento event and the text log, and the caller gets False instead of an exception.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.OFX.Impl

Partial Public Class AtualizacaoBP

#Region " Declarações "

#End Region

#Region " Exclusões "


    ''' <summary>
    ''' Returns True once the local row is gone (or was never there) and the server entry is
    ''' removed. Returns False on any exception. The two counts are used only to place the error in
    ''' the Andamento progress report.
    ''' </summary>
    Private Function _excluirTipoSangriaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                              ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            ' The BP is built on the local database and the current usuarioVO, so _obter reads
            ' from the local copy.
            Dim TipoSangriaBP As TipoSangriaBP = New TipoSangriaBP(LocalBDados, usuarioVO)
            ' This instance is replaced by the result of _obter below, so _obter decides whether a
            ' row exists.
            Dim TipoSangriaBO As TipoSangriaBO = New TipoSangriaBO(LocalBDados)

            ' DsChave is split on ';' and read by position, company first. For example "4;9" gives
            ' idEmpresa "4" and idTipoSangria "9". Any further parts are ignored.
            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idEmpresa As String = x(0)
            ' A key with no ';' leaves x with one element, so x(1) throws IndexOutOfRangeException
            ' and the catch block returns False.
            Dim idTipoSangria As String = x(1)

            ' CInt throws on text that is not numeric. The error is caught below, so the server
            ' entry is not removed and stays pending.
            TipoSangriaBO = TipoSangriaBP._obter(CInt(idEmpresa), CInt(idTipoSangria))
            ' When no local row matches, the delete is skipped but the server entry is still
            ' removed. A row already missing locally therefore counts as synchronized.
            If TipoSangriaBO IsNot Nothing Then
                ' The order is bind to LocalBDados, reload with _consultar, set IcSincronizando,
                ' then _excluir. The flag must be set before _excluir runs, or the delete runs
                ' without it.
                TipoSangriaBO.DefinirBDados(LocalBDados)
                TipoSangriaBO._consultar()
                TipoSangriaBO.IcSincronizando = True
                TipoSangriaBO._excluir()
            End If

            ' This runs only after the local delete succeeded or was skipped. If it throws, the
            ' local row is already gone, yet the function still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The error goes to the listener as a progress step marked Erro, with the table name
            ' so the user can see which sync step failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoSangria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Besides the event, the full exception is written under "Sincronizacao" so the stack
            ' trace is kept for later.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as TipoSangria, but the key has a single part: DsChave "6" gives idTipoSaidaCheque
    ''' 6, with no company part.
    ''' </summary>
    Private Function _excluirTipoSaidaChequeLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                              ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoSaidaChequeBP As TipoSaidaChequeBP = New TipoSaidaChequeBP(LocalBDados, usuarioVO)
            Dim TipoSaidaChequeBO As TipoSaidaChequeBO = New TipoSaidaChequeBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoSaidaCheque As String = x(0)

            ' CInt converts the only key part. Any text after a ';' in DsChave is ignored here.
            TipoSaidaChequeBO = TipoSaidaChequeBP._obter(CInt(idTipoSaidaCheque))
            If TipoSaidaChequeBO IsNot Nothing Then
                TipoSaidaChequeBO.DefinirBDados(LocalBDados)
                TipoSaidaChequeBO._consultar()
                TipoSaidaChequeBO.IcSincronizando = True
                TipoSaidaChequeBO._excluir()
            End If

            ' The server entry is removed even when _obter found nothing locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoSaidaCheque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow with a single-part key, but the id is converted with CByte. It therefore accepts
    ''' only 0 to 255.
    ''' </summary>
    Private Function _excluirTipoRecebimentoIntegracaoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                              ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoIntegracaoBP As TipoRecebimentoIntegracaoBP = New TipoRecebimentoIntegracaoBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoIntegracaoBO As TipoRecebimentoIntegracaoBO = New TipoRecebimentoIntegracaoBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoRecebimentoIntegracao As String = x(0)

            ' A key such as "300" makes CByte throw OverflowException. The catch block then
            ' reports it and returns False, leaving the sync entry in place.
            TipoRecebimentoIntegracaoBO = TipoRecebimentoIntegracaoBP._obter(CByte(idTipoRecebimentoIntegracao))
            If TipoRecebimentoIntegracaoBO IsNot Nothing Then
                TipoRecebimentoIntegracaoBO.DefinirBDados(LocalBDados)
                TipoRecebimentoIntegracaoBO._consultar()
                TipoRecebimentoIntegracaoBO.IcSincronizando = True
                TipoRecebimentoIntegracaoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoRecebimentoIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt. Otherwise the same load, rebind, refresh, flag and
    ''' delete sequence as the other functions.
    ''' </summary>
    Private Function _excluirTipoRecebimentoECFLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                     ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoECFBP As TipoRecebimentoECFBP = New TipoRecebimentoECFBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoECFBO As TipoRecebimentoECFBO = New TipoRecebimentoECFBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoRecebimentoECF As String = x(0)

            ' _obter receives only the type id, so the lookup is not limited to a company.
            TipoRecebimentoECFBO = TipoRecebimentoECFBP._obter(CInt(idTipoRecebimentoECF))
            If TipoRecebimentoECFBO IsNot Nothing Then
                TipoRecebimentoECFBO.DefinirBDados(LocalBDados)
                TipoRecebimentoECFBO._consultar()
                TipoRecebimentoECFBO.IcSincronizando = True
                TipoRecebimentoECFBO._excluir()
            End If

            ' The server entry is removed after the local step whether or not a row was found.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoRecebimentoECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' The key has three parts, in this order: company, receipt type, sale type. For example
    ''' "2;5;40" gives empresa 2, recebimento 5 and venda 40.
    ''' </summary>
    Private Function _excluirTipoRecebimentoAceitoEmTipoVendaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                     ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoAceitoEmTipoVendaBP As TipoRecebimentoAceitoEmTipoVendaBP = New TipoRecebimentoAceitoEmTipoVendaBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idEmpresa As String = x(0)
            Dim idTipoRecebimento As String = x(1)
            ' idTipovenda here and idTipoVenda on the _obter line are the same variable, because
            ' VB identifiers ignore case.
            Dim idTipovenda As String = x(2)

            ' The middle part goes through CByte while the other two use CInt, so "2;256;40"
            ' overflows and the function returns False.
            TipoRecebimentoAceitoEmTipoVendaBO = TipoRecebimentoAceitoEmTipoVendaBP._obter(CInt(idEmpresa), CByte(idTipoRecebimento), CInt(idTipoVenda))
            If TipoRecebimentoAceitoEmTipoVendaBO IsNot Nothing Then
                TipoRecebimentoAceitoEmTipoVendaBO.DefinirBDados(LocalBDados)
                TipoRecebimentoAceitoEmTipoVendaBO._consultar()
                TipoRecebimentoAceitoEmTipoVendaBO.IcSincronizando = True
                TipoRecebimentoAceitoEmTipoVendaBO._excluir()
            End If

            ' A key with fewer than three parts throws before this call, so the server entry is
            ' removed only for a key that parses fully.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoRecebimentoAceitoEmTipoVenda", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-part key, company then receipt type, with both parts converted by CInt.
    ''' </summary>
    Private Function _excluirTipoRecebimentoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                  ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoRecebimentoBP As TipoRecebimentoBP = New TipoRecebimentoBP(LocalBDados, usuarioVO)
            Dim TipoRecebimentoBO As TipoRecebimentoBO = New TipoRecebimentoBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idEmpresa As String = x(0)
            Dim idTipoRecebimento As String = x(1)

            ' Here the receipt type id goes through CInt, while the
            ' TipoRecebimentoAceitoEmTipoVenda function converts the same position with CByte.
            TipoRecebimentoBO = TipoRecebimentoBP._obter(CInt(idEmpresa), CInt(idTipoRecebimento))
            If TipoRecebimentoBO IsNot Nothing Then
                TipoRecebimentoBO.DefinirBDados(LocalBDados)
                TipoRecebimentoBO._consultar()
                TipoRecebimentoBO.IcSincronizando = True
                TipoRecebimentoBO._excluir()
            End If

            ' Reached after the delete, or directly when no local row matched.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoRecebimento", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt. The same pattern of load, rebind to LocalBDados,
    ''' refresh, flag and delete applies.
    ''' </summary>
    Private Function _excluirTipoParametroEmpresaUsuariaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                  ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoParametroEmpresaUsuariaBP As TipoParametroEmpresaUsuariaBP = New TipoParametroEmpresaUsuariaBP(LocalBDados, usuarioVO)
            Dim TipoParametroEmpresaUsuariaBO As TipoParametroEmpresaUsuariaBO = New TipoParametroEmpresaUsuariaBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoParametroEmpresaUsuaria As String = x(0)

            TipoParametroEmpresaUsuariaBO = TipoParametroEmpresaUsuariaBP._obter(CInt(idTipoParametroEmpresaUsuaria))
            If TipoParametroEmpresaUsuariaBO IsNot Nothing Then
                TipoParametroEmpresaUsuariaBO.DefinirBDados(LocalBDados)
                TipoParametroEmpresaUsuariaBO._consultar()
                TipoParametroEmpresaUsuariaBO.IcSincronizando = True
                TipoParametroEmpresaUsuariaBO._excluir()
            End If

            ' The server entry is removed only when no exception occurs in the parsing, lookup or
            ' delete steps above.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoParametroEmpresaUsuaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two-part key, company then NF type. The NF type goes through CByte, so "1;12" works and
    ''' "1;999" returns False.
    ''' </summary>
    Private Function _excluirTipoNFLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                         ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoNFBP As TipoNFBP = New TipoNFBP(LocalBDados, usuarioVO)
            Dim TipoNFBO As TipoNFBO = New TipoNFBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idEmpresa As String = x(0)
            Dim idTipoNF As String = x(1)

            ' A non-numeric company part makes CInt throw before the CByte conversion of the
            ' second part runs.
            TipoNFBO = TipoNFBP._obter(CInt(idEmpresa), CByte(idTipoNF))
            If TipoNFBO IsNot Nothing Then
                TipoNFBO.DefinirBDados(LocalBDados)
                TipoNFBO._consultar()
                TipoNFBO.IcSincronizando = True
                TipoNFBO._excluir()
            End If

            ' The server entry is cleared even if the NF type was already absent locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoNF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt and passed to _obter with no company part.
    ''' </summary>
    Private Function _excluirTipoMovimentoKardexLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                      ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoMovimentoKardexBP As TipoMovimentoKardexBP = New TipoMovimentoKardexBP(LocalBDados, usuarioVO)
            Dim TipoMovimentoKardexBO As TipoMovimentoKardexBO = New TipoMovimentoKardexBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoMovimentoKardex As String = x(0)

            TipoMovimentoKardexBO = TipoMovimentoKardexBP._obter(CInt(idTipoMovimentoKardex))

            If TipoMovimentoKardexBO IsNot Nothing Then
                TipoMovimentoKardexBO.DefinirBDados(LocalBDados)
                TipoMovimentoKardexBO._consultar()
                TipoMovimentoKardexBO.IcSincronizando = True
                TipoMovimentoKardexBO._excluir()
            End If

            ' A failure in _excluir skips this line, so the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoMovimentoKardex", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt. Otherwise the same flow as the other delete functions.
    ''' </summary>
    Private Function _excluirTipoLogradouroLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoLogradouroBP As TipoLogradouroBP = New TipoLogradouroBP(LocalBDados, usuarioVO)
            Dim TipoLogradouroBO As TipoLogradouroBO = New TipoLogradouroBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoLogradouro As String = x(0)

            ' When the id has no local row, _obter's result is Nothing and only the server entry
            ' is removed below.
            TipoLogradouroBO = TipoLogradouroBP._obter(CInt(idTipoLogradouro))

            If TipoLogradouroBO IsNot Nothing Then
                TipoLogradouroBO.DefinirBDados(LocalBDados)
                TipoLogradouroBO._consultar()
                TipoLogradouroBO.IcSincronizando = True
                TipoLogradouroBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoLogradouro", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CByte, so ids above 255 fail with OverflowException and the
    ''' function returns False.
    ''' </summary>
    Private Function _excluirTipoLanCCBancariaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                    ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoLanCCBancariaBP As TipoLanCCBancariaBP = New TipoLanCCBancariaBP(LocalBDados, usuarioVO)
            Dim TipoLanCCBancariaBO As TipoLanCCBancariaBO = New TipoLanCCBancariaBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoLanCCBancaria As String = x(0)

            TipoLanCCBancariaBO = TipoLanCCBancariaBP._obter(CByte(idTipoLanCCBancaria))

            If TipoLanCCBancariaBO IsNot Nothing Then
                TipoLanCCBancariaBO.DefinirBDados(LocalBDados)
                TipoLanCCBancariaBO._consultar()
                TipoLanCCBancariaBO.IcSincronizando = True
                TipoLanCCBancariaBO._excluir()
            End If

            ' Reached only after the byte conversion and the optional local delete succeeded.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoLanCCBancaria", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Two-part key, company then cash-flow entry type, both converted with CInt. For example
    ''' "3;14" gives 3 and 14.
    ''' </summary>
    Private Function _excluirTipoLancamentoFluxoCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                           ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoLancamentoFluxoCaixaBP As TipoLancamentoFluxoCaixaBP = New TipoLancamentoFluxoCaixaBP(LocalBDados, usuarioVO)
            Dim TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO = New TipoLancamentoFluxoCaixaBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idEmpresa As String = x(0)
            Dim idTipoLancamentoFluxoCaixa As String = x(1)

            ' A key with one part throws IndexOutOfRangeException on x(1) before this lookup, and
            ' the catch reports it.
            TipoLancamentoFluxoCaixaBO = TipoLancamentoFluxoCaixaBP._obter(CInt(idEmpresa), CInt(idTipoLancamentoFluxoCaixa))

            If TipoLancamentoFluxoCaixaBO IsNot Nothing Then
                TipoLancamentoFluxoCaixaBO.DefinirBDados(LocalBDados)
                TipoLancamentoFluxoCaixaBO._consultar()
                TipoLancamentoFluxoCaixaBO.IcSincronizando = True
                TipoLancamentoFluxoCaixaBO._excluir()
            End If

            ' The server entry is cleared after the local step whether or not a row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoLancamentoFluxoCaixa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt, with no company part in the lookup.
    ''' </summary>
    Private Function _excluirTipoKardexLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                             ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoKardexBP As TipoKardexBP = New TipoKardexBP(LocalBDados, usuarioVO)
            Dim TipoKardexBO As TipoKardexBO = New TipoKardexBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoKardex As String = x(0)

            TipoKardexBO = TipoKardexBP._obter(CInt(idTipoKardex))

            If TipoKardexBO IsNot Nothing Then
                TipoKardexBO.DefinirBDados(LocalBDados)
                TipoKardexBO._consultar()
                TipoKardexBO.IcSincronizando = True
                TipoKardexBO._excluir()
            End If

            ' Not reached when _consultar or _excluir throws, so that sync entry remains for a
            ' later attempt.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoKardex", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt. The same load, rebind, refresh, flag and delete flow
    ''' applies.
    ''' </summary>
    Private Function _excluirTipoIntegracaoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoIntegracaoBP As TipoIntegracaoBP = New TipoIntegracaoBP(LocalBDados, usuarioVO)
            Dim TipoIntegracaoBO As TipoIntegracaoBO = New TipoIntegracaoBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoIntegracao As String = x(0)

            TipoIntegracaoBO = TipoIntegracaoBP._obter(CInt(idTipoIntegracao))

            If TipoIntegracaoBO IsNot Nothing Then
                TipoIntegracaoBO.DefinirBDados(LocalBDados)
                TipoIntegracaoBO._consultar()
                TipoIntegracaoBO.IcSincronizando = True
                TipoIntegracaoBO._excluir()
            End If

            ' The server entry is removed even when no local row matched the id.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Single-part key converted with CInt, following the same sequence as the other delete
    ''' functions in this region.
    ''' </summary>
    Private Function _excluirTipoImpostoLocal(ByVal SincronizacaoBO As SincronizacaoBO,
                                              ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim TipoImpostoBP As TipoImpostoBP = New TipoImpostoBP(LocalBDados, usuarioVO)
            Dim TipoImpostoBO As TipoImpostoBO = New TipoImpostoBO(LocalBDados)

            Dim x() As String = SincronizacaoBO.DsChave.Split(New Char() {";"})
            Dim idTipoImposto As String = x(0)

            TipoImpostoBO = TipoImpostoBP._obter(CInt(idTipoImposto))

            If TipoImpostoBO IsNot Nothing Then
                TipoImpostoBO.DefinirBDados(LocalBDados)
                TipoImpostoBO._consultar()
                TipoImpostoBO.IcSincronizando = True
                TipoImpostoBO._excluir()
            End If

            ' The server entry is removed only after every earlier step completed without an
            ' exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The reported table name is fixed per function, so the progress listener can tell
            ' which table failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoImposto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False
        End Try
    End Function

#End Region


End Class
