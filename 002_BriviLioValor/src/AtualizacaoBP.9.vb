' Copies single records from the server database into the local database, one synchronization
' entry per call, for several tables. Every routine follows the same path: split the entry's
' DsChave on semicolons into positional key parts, read the record through a business-process
' object bound to ServidorBDados, and if it exists, set IcSincronizando, rebind it to LocalBDados
' and save it. All routines share the class's ServidorBDados, LocalBDados and usuarioVO, and they
' delete the server-side entry only after that save has completed. Failures are reported through
' the Andamento event and the text log; two connection-failure messages are rethrown and any other
' error yields False.
Imports System
Imports BriviLio.Valor.Comum
Imports FirebirdSql.Data.FirebirdClient
Imports System.Transactions
Imports FusionClass
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Funcao
Imports BriviLio.Valor.Persistencia
Imports BriviLio.Valor.Controlador
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

#Region "Funções/Rotinas Privadas"

#Region "Sincronização"
    ''' <summary>
    ''' Receives one CTe entry. DsChave is read by position as _IdVendaParceiro, _IdFilial,
    ''' _IdEmpresa, _IdNFe, so "10;2;1;555" looks up 10, 2, 1 and 555. The result is True when the
    ''' entry was handled, whether or not the server still had the record, and False after an error
    ''' that was not rethrown.
    ''' </summary>
    Private Function _receberCTe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CTeBP As CTeBP
        Dim CTeBPLocal As CTeBP
        Dim CTeBO As CTeBO = Nothing
        Dim _dsChave() As String
        Dim _IdVendaParceiro As String
        Dim _IdFilial As String
        Dim _IdEmpresa As String
        Dim _IdNFe As String
        Try
            CTeBP = New CTeBP(ServidorBDados, usuarioVO)
            CTeBPLocal = New CTeBP(LocalBDados, usuarioVO)
            CTeBO = New CTeBO(LocalBDados)

            ' With fewer than four parts the indexing below throws IndexOutOfRangeException, which
            ' lands in the Catch and returns False with the server entry untouched. An empty
            ' DsChave splits into one empty string and fails the same way. Extra parts are
            ' ignored.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdVendaParceiro = _dsChave(0)
            _IdFilial = _dsChave(1)
            _IdEmpresa = _dsChave(2)
            _IdNFe = _dsChave(3)

            ' The lookup goes through CTeBP, which is bound to ServidorBDados, so the object comes
            ' from the server and replaces the empty local CTeBO created above.
            CTeBO = CTeBP._obter(_IdVendaParceiro, _IdFilial, _IdEmpresa, _IdNFe)

            ' If the server no longer has the record, nothing is written locally, but the entry is
            ' still deleted below and True is returned.
            If CTeBO Is Nothing = False Then
                CTeBO.IcSincronizando = True
                ' The object was loaded from the server connection, so it is rebound to
                ' LocalBDados before _salvar to direct the save at the local database; the flag is
                ' set first so it is already true when saving.
                CTeBO.DefinirBDados(LocalBDados)
                CTeBO._salvar()
            End If

            ' This runs only after the save, so a save that throws skips the deletion and leaves
            ' the entry on the server.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports the failure with the processed and total counts so progress can be shown,
            ' then writes the message and full exception to the "Sincronizacao" log.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CTe", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Matching is a substring search on ex.Message, so it depends on the exact wording.
            ' Only these two connection texts propagate to the caller; every other error is
            ' absorbed here.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            ' Non-connection errors end as False, leaving the server entry in place.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one CteMDFe entry. Its key has five positional parts, the CTe layout plus _NumRps;
    ''' for example "10;2;1;555;7" passes 10, 2, 1, 555 and 7 to _obter.
    ''' </summary>
    Private Function _receberCteMDFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CteMDFeBP As CteMDFeBP
        Dim CteMDFeBPLocal As CteMDFeBP
        Dim CteMDFeBO As CteMDFeBO = Nothing
        Dim _dsChave() As String
        Dim _IdVendaParceiro As String
        Dim _IdFilial As String
        Dim _IdEmpresa As String
        Dim _IdNFe As String
        Dim _NumRps As String
        Try
            CteMDFeBP = New CteMDFeBP(ServidorBDados, usuarioVO)
            CteMDFeBPLocal = New CteMDFeBP(LocalBDados, usuarioVO)
            CteMDFeBO = New CteMDFeBO(LocalBDados)

            ' A key with only four parts, valid for CTe, fails here at index 4 and returns False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdVendaParceiro = _dsChave(0)
            _IdFilial = _dsChave(1)
            _IdEmpresa = _dsChave(2)
            _IdNFe = _dsChave(3)
            _NumRps = _dsChave(4)

            ' All five parts are passed as strings; the server-side business-process object is
            ' responsible for interpreting them.
            CteMDFeBO = CteMDFeBP._obter(_IdVendaParceiro, _IdFilial, _IdEmpresa, _IdNFe, _NumRps)

            If CteMDFeBO Is Nothing = False Then
                CteMDFeBO.IcSincronizando = True
                CteMDFeBO.DefinirBDados(LocalBDados)
                CteMDFeBO._salvar()
            End If

            ' Deletion follows the local save, so an exception from _salvar keeps the entry on the
            ' server.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CteMDFe", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same two connection-failure texts as the other routines; everything else is logged
            ' and becomes False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one CTRC entry using the same four-part key as CTe: _IdVendaParceiro, _IdFilial,
    ''' _IdEmpresa, _IdNFe.
    ''' </summary>
    Private Function _receberCTRC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CTRCBP As CTRCBP
        Dim CTRCBPLocal As CTRCBP
        Dim CTRCBO As CTRCBO = Nothing
        Dim _dsChave() As String
        Dim _IdVendaParceiro As String
        Dim _IdFilial As String
        Dim _IdEmpresa As String
        Dim _IdNFe As String
        Try
            CTRCBP = New CTRCBP(ServidorBDados, usuarioVO)
            CTRCBPLocal = New CTRCBP(LocalBDados, usuarioVO)
            CTRCBO = New CTRCBO(LocalBDados)

            ' For "3;1;1;42", _obter receives 3, 1, 1 and 42; fewer parts throw and return False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdVendaParceiro = _dsChave(0)
            _IdFilial = _dsChave(1)
            _IdEmpresa = _dsChave(2)
            _IdNFe = _dsChave(3)

            CTRCBO = CTRCBP._obter(_IdVendaParceiro, _IdFilial, _IdEmpresa, _IdNFe)

            ' A missing server record still counts as handled: the entry is deleted and True
            ' returned.
            If CTRCBO Is Nothing = False Then
                CTRCBO.IcSincronizando = True
                CTRCBO.DefinirBDados(LocalBDados)
                CTRCBO._salvar()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The label names the table so the progress display shows which routine failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CTRC", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one CTRCEmitido entry with a three-part key: _IdVendaParceiro, _IdFilial,
    ''' _IdEmpresa, with no NFe part.
    ''' </summary>
    Private Function _receberCTRCEmitido(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CTRCEmitidoBP As CTRCEmitidoBP
        Dim CTRCEmitidoBPLocal As CTRCEmitidoBP
        Dim CTRCEmitidoBO As CTRCEmitidoBO = Nothing
        Dim _dsChave() As String
        Dim _IdVendaParceiro As String
        Dim _IdFilial As String
        Dim _IdEmpresa As String
        Try
            CTRCEmitidoBP = New CTRCEmitidoBP(ServidorBDados, usuarioVO)
            CTRCEmitidoBPLocal = New CTRCEmitidoBP(LocalBDados, usuarioVO)
            CTRCEmitidoBO = New CTRCEmitidoBO(LocalBDados)

            ' For "10;2;1", _obter gets 10, 2 and 1; a fourth part would be ignored, and two parts
            ' throw and return False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdVendaParceiro = _dsChave(0)
            _IdFilial = _dsChave(1)
            _IdEmpresa = _dsChave(2)

            CTRCEmitidoBO = CTRCEmitidoBP._obter(_IdVendaParceiro, _IdFilial, _IdEmpresa)

            If CTRCEmitidoBO Is Nothing = False Then
                CTRCEmitidoBO.IcSincronizando = True
                ' Rebinding to LocalBDados before _salvar sends the save to the local connection
                ' rather than the server it came from.
                CTRCEmitidoBO.DefinirBDados(LocalBDados)
                CTRCEmitidoBO._salvar()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CTRCEmitido", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Connection failures propagate to the caller; any other exception returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one CupomFiscal entry keyed by _IdCaixa, _DtEmissao, _IdFilial and _NumSerie, in
    ''' that order.
    ''' </summary>
    Private Function _receberCupomFiscal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim CupomFiscalBP As CupomFiscalBP
        Dim CupomFiscalBPLocal As CupomFiscalBP
        Dim CupomFiscalBO As CupomFiscalBO = Nothing
        Dim _dsChave() As String
        Dim _IdCaixa As String
        Dim _DtEmissao As String
        Dim _IdFilial As String
        Dim _NumSerie As String
        Try
            CupomFiscalBP = New CupomFiscalBP(ServidorBDados, usuarioVO)
            CupomFiscalBPLocal = New CupomFiscalBP(LocalBDados, usuarioVO)
            CupomFiscalBO = New CupomFiscalBO(LocalBDados)

            ' _DtEmissao is kept as the raw text from DsChave and handed to _obter unparsed, so
            ' whatever form the entry holds is passed on as is.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdCaixa = _dsChave(0)
            _DtEmissao = _dsChave(1)
            _IdFilial = _dsChave(2)
            _NumSerie = _dsChave(3)

            ' For "5;<date>;2;ABC", _obter receives caixa 5, the date text, filial 2 and serie
            ' ABC.
            CupomFiscalBO = CupomFiscalBP._obter(_IdCaixa, _DtEmissao, _IdFilial, _NumSerie)

            If CupomFiscalBO Is Nothing = False Then
                CupomFiscalBO.IcSincronizando = True
                CupomFiscalBO.DefinirBDados(LocalBDados)
                ' This is the only routine here that passes an argument to _salvar, giving False.
                CupomFiscalBO._salvar(False)
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela CupomFiscal", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same error handling as the other routines: two connection texts rethrown, others
            ' logged and returned as False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one DepositoCCBancaria entry with a two-part key: _IdFilial then _IdDeposito.
    ''' </summary>
    Private Function _receberDepositoCCBancaria(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DepositoCCBancariaBP As DepositoCCBancariaBP
        Dim DepositoCCBancariaBPLocal As DepositoCCBancariaBP
        Dim DepositoCCBancariaBO As DepositoCCBancariaBO = Nothing
        Dim _dsChave() As String
        Dim _IdFilial As String
        Dim _IdDeposito As String
        Try
            DepositoCCBancariaBP = New DepositoCCBancariaBP(ServidorBDados, usuarioVO)
            DepositoCCBancariaBPLocal = New DepositoCCBancariaBP(LocalBDados, usuarioVO)
            DepositoCCBancariaBO = New DepositoCCBancariaBO(LocalBDados)

            ' "2;900" gives filial 2 and deposito 900; a single-part key throws at index 1 and
            ' returns False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdFilial = _dsChave(0)
            _IdDeposito = _dsChave(1)

            DepositoCCBancariaBO = DepositoCCBancariaBP._obter(_IdFilial, _IdDeposito)

            If DepositoCCBancariaBO Is Nothing = False Then
                DepositoCCBancariaBO.IcSincronizando = True
                DepositoCCBancariaBO.DefinirBDados(LocalBDados)
                DepositoCCBancariaBO._salvar()
            End If

            ' Reached only after the optional local save completes, so a missing server record
            ' still removes the entry.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DepositoCCBancaria", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Message-based check; errors other than the two connection texts stay inside and
            ' produce False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one DesbloqueioBico entry with a two-part key: _IdFilial then _IdBico.
    ''' </summary>
    Private Function _receberDesbloqueioBico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DesbloqueioBicoBP As DesbloqueioBicoBP
        Dim DesbloqueioBicoBPLocal As DesbloqueioBicoBP
        Dim DesbloqueioBicoBO As DesbloqueioBicoBO = Nothing
        Dim _dsChave() As String
        Dim _IdFilial As String
        Dim _IdBico As String
        Try
            DesbloqueioBicoBP = New DesbloqueioBicoBP(ServidorBDados, usuarioVO)
            DesbloqueioBicoBPLocal = New DesbloqueioBicoBP(LocalBDados, usuarioVO)
            DesbloqueioBicoBO = New DesbloqueioBicoBO(LocalBDados)

            ' "2;8" gives filial 2 and bico 8; a key without a semicolon fails at index 1 and
            ' returns False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdFilial = _dsChave(0)
            _IdBico = _dsChave(1)

            DesbloqueioBicoBO = DesbloqueioBicoBP._obter(_IdFilial, _IdBico)

            If DesbloqueioBicoBO Is Nothing = False Then
                DesbloqueioBicoBO.IcSincronizando = True
                DesbloqueioBicoBO.DefinirBDados(LocalBDados)
                ' The save runs against LocalBDados after the flag is set, so any exception here
                ' skips the server deletion.
                DesbloqueioBicoBO._salvar()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DesbloqueioBico", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection failures leave the routine; the rest are reported and become
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one Descarga entry with a three-part key: _IdFilial, _IdDescarga, _CodTanque.
    ''' </summary>
    Private Function _receberDescarga(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DescargaBP As DescargaBP
        Dim DescargaBPLocal As DescargaBP
        Dim DescargaBO As DescargaBO = Nothing
        Dim _dsChave() As String
        Dim _IdFilial As String
        Dim _IdDescarga As String
        Dim _CodTanque As String
        Try
            DescargaBP = New DescargaBP(ServidorBDados, usuarioVO)
            DescargaBPLocal = New DescargaBP(LocalBDados, usuarioVO)
            DescargaBO = New DescargaBO(LocalBDados)

            ' "2;77;3" gives filial 2, descarga 77, tanque 3; two parts throw at index 2 and
            ' return False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdFilial = _dsChave(0)
            _IdDescarga = _dsChave(1)
            _CodTanque = _dsChave(2)

            ' The three parts go to the server lookup in key order; a Nothing result skips the
            ' local save.
            DescargaBO = DescargaBP._obter(_IdFilial, _IdDescarga, _CodTanque)

            If DescargaBO Is Nothing = False Then
                DescargaBO.IcSincronizando = True
                DescargaBO.DefinirBDados(LocalBDados)
                DescargaBO._salvar()
            End If

            ' Deletion follows the save, so a failed save leaves the entry on the server.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Descarga", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Rethrows only on the two connection texts; any other failure returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one DescontinuidadeEncerranteBico entry whose two-part key matches DesbloqueioBico:
    ''' _IdFilial then _IdBico.
    ''' </summary>
    Private Function _receberDescontinuidadeEncerranteBico(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DescontinuidadeEncerranteBicoBP As DescontinuidadeEncerranteBicoBP
        Dim DescontinuidadeEncerranteBicoBPLocal As DescontinuidadeEncerranteBicoBP
        Dim DescontinuidadeEncerranteBicoBO As DescontinuidadeEncerranteBicoBO = Nothing
        Dim _dsChave() As String
        Dim _IdFilial As String
        Dim _IdBico As String
        Try
            DescontinuidadeEncerranteBicoBP = New DescontinuidadeEncerranteBicoBP(ServidorBDados, usuarioVO)
            DescontinuidadeEncerranteBicoBPLocal = New DescontinuidadeEncerranteBicoBP(LocalBDados, usuarioVO)
            DescontinuidadeEncerranteBicoBO = New DescontinuidadeEncerranteBicoBO(LocalBDados)

            ' "2;8" gives filial 2 and bico 8; a missing second part throws and returns False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdFilial = _dsChave(0)
            _IdBico = _dsChave(1)

            DescontinuidadeEncerranteBicoBO = DescontinuidadeEncerranteBicoBP._obter(_IdFilial, _IdBico)

            If DescontinuidadeEncerranteBicoBO Is Nothing = False Then
                DescontinuidadeEncerranteBicoBO.IcSincronizando = True
                DescontinuidadeEncerranteBicoBO.DefinirBDados(LocalBDados)
                ' The save targets LocalBDados because of the rebinding just before it.
                DescontinuidadeEncerranteBicoBO._salvar()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DescontinuidadeEncerranteBico", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Same connection-text check as the other routines; all other errors are absorbed.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one DescontoFidelidadeAdministradora entry. Unlike most routines here, the key has
    ''' no filial part: just _IdAdministradora then _IdSistema.
    ''' </summary>
    Private Function _receberDescontoFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DescontoFidelidadeAdministradoraBP As DescontoFidelidadeAdministradoraBP
        Dim DescontoFidelidadeAdministradoraBPLocal As DescontoFidelidadeAdministradoraBP
        Dim DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO = Nothing
        Dim _dsChave() As String
        Dim _IdAdministradora As String
        Dim _IdSistema As String
        Try
            DescontoFidelidadeAdministradoraBP = New DescontoFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            DescontoFidelidadeAdministradoraBPLocal = New DescontoFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            DescontoFidelidadeAdministradoraBO = New DescontoFidelidadeAdministradoraBO(LocalBDados)

            ' "4;1" gives administradora 4 and sistema 1; a single part throws at index 1 and
            ' returns False.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdAdministradora = _dsChave(0)
            _IdSistema = _dsChave(1)

            DescontoFidelidadeAdministradoraBO = DescontoFidelidadeAdministradoraBP._obter(_IdAdministradora, _IdSistema)

            ' When the server has no record for that pair, the entry is still removed and True
            ' returned.
            If DescontoFidelidadeAdministradoraBO Is Nothing = False Then
                DescontoFidelidadeAdministradoraBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraBO._salvar()
            End If

            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DescontoFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' Only the two connection messages propagate; anything else is logged and returns
            ' False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Receives one DescontoFidelidadeAdministradoraAbastecimento entry with a two-part key:
    ''' _IdFilial then _IdDesconto, unlike the administradora/sistema key above.
    ''' </summary>
    Private Function _receberDescontoFidelidadeAdministradoraAbastecimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Dim DescontoFidelidadeAdministradoraAbastecimentoBP As DescontoFidelidadeAdministradoraAbastecimentoBP
        Dim DescontoFidelidadeAdministradoraAbastecimentoBPLocal As DescontoFidelidadeAdministradoraAbastecimentoBP
        Dim DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO = Nothing
        Dim _dsChave() As String
        Dim _IdFilial As String
        Dim _IdDesconto As String
        Try
            DescontoFidelidadeAdministradoraAbastecimentoBP = New DescontoFidelidadeAdministradoraAbastecimentoBP(ServidorBDados, usuarioVO)
            DescontoFidelidadeAdministradoraAbastecimentoBPLocal = New DescontoFidelidadeAdministradoraAbastecimentoBP(LocalBDados, usuarioVO)
            DescontoFidelidadeAdministradoraAbastecimentoBO = New DescontoFidelidadeAdministradoraAbastecimentoBO(LocalBDados)

            ' "2;15" gives filial 2 and desconto 15; an entry built with the
            ' DescontoFidelidadeAdministradora layout would be read positionally here with no
            ' check.
            _dsChave = SincronizacaoBO.DsChave.Split(";")
            _IdFilial = _dsChave(0)
            _IdDesconto = _dsChave(1)

            DescontoFidelidadeAdministradoraAbastecimentoBO = DescontoFidelidadeAdministradoraAbastecimentoBP._obter(_IdFilial, _IdDesconto)

            If DescontoFidelidadeAdministradoraAbastecimentoBO Is Nothing = False Then
                DescontoFidelidadeAdministradoraAbastecimentoBO.IcSincronizando = True
                DescontoFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(LocalBDados)
                DescontoFidelidadeAdministradoraAbastecimentoBO._salvar()
            End If

            ' As in every routine, the server entry is removed only after the local write, or when
            ' there was nothing to write.
            Call _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' Reports with the counts supplied by the caller; this event is raised only on failure
            ' in these routines.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela DescontoFidelidadeAdministradoraAbastecimento", ex.Message, AndamentoProcessamento.Exibir, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
                Throw ex
            ElseIf (ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
                ' caso de erro de conexão a api, exibir a msg
                Throw ex
            End If
            ' Any error other than the two connection texts ends here, with the server entry still
            ' present.
            Return False
        End Try
    End Function
#End Region
#End Region

End Class
