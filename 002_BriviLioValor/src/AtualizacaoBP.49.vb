' Copies single rows of several tables from the local database to the server database, one row for
' each pending synchronization entry. Each _enviar function builds two BPs of the same type, one
' on LocalBDados and one on ServidorBDados. It splits the entry's DsChave on semicolons into key
' parts and loads the row locally with _obter. It then rebinds the loaded object to the server
' connection through DefinirBDados and saves it with _salvar. Only after that does it call
' _excluirSincronizacaoLocal for the entry's IdSincronizacao and return True; on failure it raises
' Andamento, writes a text log and returns False, but rethrows connection-loss errors.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comercial
Imports DFe.Classes.Flags
Imports BriviLio.Valor.DFe
Imports System.Transactions
Imports BriviLio.Valor.Servico.Comum
Imports BriviLio.Valor.Servico.Comum.VO_Extensao
Imports BriviLio.Valor.Servico.Comum.BP_Extensao

Partial Public Class AtualizacaoBP


#Region "Eventos"

#End Region

#Region "Methods"


#Region "Metodos BDados Servidor"
    ''' <summary>
    ''' Sends the LayoutCheque row named by the entry's key to the server. QtTotalDeRegistro and
    ''' QtRegistroProcessado are used only in the Andamento event raised on failure. The result is
    ''' True when the entry was handled and False when a non-connection error was absorbed.
    ''' </summary>
    Private Function _enviarLayoutCheque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim CdChave As String
        Dim VtrChave() As String
        Dim LayoutChequeBP As BriviLio.Valor.LayoutChequeBP
        Dim LayoutChequeBPBase As BriviLio.Valor.LayoutChequeBP
        Dim LayoutChequeBO As BriviLio.Valor.LayoutChequeBO = Nothing

        Try

            ' The local BP is only a reader: _obter runs against it, so the row sent is always the
            ' one stored locally.
            LayoutChequeBP = New BriviLio.Valor.LayoutChequeBP(Me.LocalBDados, Me.usuarioVO)

            ' The server BP is built only to supply its BDados, which is handed to the loaded
            ' object further down; none of its methods are called here.
            LayoutChequeBPBase = New BriviLio.Valor.LayoutChequeBP(Me.ServidorBDados, Me.usuarioVO)
            LayoutChequeBO = New BriviLio.Valor.LayoutChequeBO(LayoutChequeBPBase.BDados)

            ' DsChave holds key parts separated by semicolons, and this table reads only element
            ' 0, so "12" and "12;extra" both give CdChave "12". A DsChave without any semicolon
            ' still yields one element, so this index does not fail.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdChave = VtrChave(0)

            ' _obter replaces the object created just above. If the row no longer exists locally
            ' the result is Nothing, and no save is attempted.
            LayoutChequeBO = LayoutChequeBP._obter(CdChave)
            If LayoutChequeBO IsNot Nothing Then
                LayoutChequeBO.IcSincronizando = True
                ' Rebinding to the server's BDados is what makes the following _salvar write to
                ' the server rather than back into the local database. The object keeps the values
                ' loaded locally; only its connection changes.
                LayoutChequeBO.DefinirBDados(LayoutChequeBPBase.BDados)
                LayoutChequeBO._salvar()
            End If

            ' Runs even when _obter returned Nothing, so an entry whose row is gone is still
            ' cleared and reported as True. It runs only after _salvar returned, so a failed save
            ' leaves the entry in place.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' Reports the failure with the current counts, the table name and the exception text,
            ' tagged EnviadoServidor.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LayoutCheque", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            ' Every caught error is logged under the "Sincronizacao" category before the rethrow
            ' decision.
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The two messages are the provider's text for a closed connection and for a
            ' connection cancelled by the remote host. The match is on message text, so only
            ' errors carrying exactly these localized messages escape this function; they reach
            ' the caller as exceptions instead of a per-row False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Any other error, such as a key with too few parts or a failing save, ends here, and
            ' the synchronization entry is not deleted.
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LayOutNotaFiscalSaida row to the server, following the same load-locally,
    ''' save-remotely steps as the cheque layout.
    ''' </summary>
    Private Function _enviarLayOutNotaFiscalSaida(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim CdChave As String
        Dim VtrChave() As String
        Dim LayOutNotaFiscalSaidaBP As BriviLio.Valor.LayOutNotaFiscalSaidaBP
        Dim LayOutNotaFiscalSaidaBPBase As BriviLio.Valor.LayOutNotaFiscalSaidaBP
        Dim LayOutNotaFiscalSaidaBO As BriviLio.Valor.LayOutNotaFiscalSaidaBO = Nothing

        Try

            LayOutNotaFiscalSaidaBP = New BriviLio.Valor.LayOutNotaFiscalSaidaBP(Me.LocalBDados, Me.usuarioVO)

            LayOutNotaFiscalSaidaBPBase = New BriviLio.Valor.LayOutNotaFiscalSaidaBP(Me.ServidorBDados, Me.usuarioVO)
            LayOutNotaFiscalSaidaBO = New BriviLio.Valor.LayOutNotaFiscalSaidaBO(LayOutNotaFiscalSaidaBPBase.BDados)

            ' Single-part key again: element 0 is the only lookup value and is passed to _obter as
            ' text; any further parts are ignored.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdChave = VtrChave(0)

            LayOutNotaFiscalSaidaBO = LayOutNotaFiscalSaidaBP._obter(CdChave)
            If LayOutNotaFiscalSaidaBO IsNot Nothing Then
                LayOutNotaFiscalSaidaBO.IcSincronizando = True
                LayOutNotaFiscalSaidaBO.DefinirBDados(LayOutNotaFiscalSaidaBPBase.BDados)
                ' The save happens on the server connection set on the previous line; an exception
                ' here skips the deletion of the entry below.
                LayOutNotaFiscalSaidaBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LayOutNotaFiscalSaida", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection-loss messages are rethrown with the table's error already logged; every
            ' other failure becomes False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one Lembrete row, identified by company and person, to the server.
    ''' </summary>
    Private Function _enviarLembrete(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim CdPessoa As String
        Dim LembreteBP As BriviLio.Valor.LembreteBP
        Dim LembreteBPBase As BriviLio.Valor.LembreteBP
        Dim LembreteBO As BriviLio.Valor.LembreteBO = Nothing

        Try

            LembreteBP = New BriviLio.Valor.LembreteBP(Me.LocalBDados, Me.usuarioVO)

            LembreteBPBase = New BriviLio.Valor.LembreteBP(Me.ServidorBDados, Me.usuarioVO)
            LembreteBO = New BriviLio.Valor.LembreteBO(LembreteBPBase.BDados)

            ' Two-part key: for DsChave "3;150", CdEmpresa is "3" and CdPessoa is "150". With only
            ' "3", reading VtrChave(1) throws IndexOutOfRangeException, which the Catch logs and
            ' turns into False.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            CdPessoa = VtrChave(1)

            ' Both parts are passed as strings in the order company, person; any conversion is
            ' left to _obter.
            LembreteBO = LembreteBP._obter(CdEmpresa, CdPessoa)
            If LembreteBO IsNot Nothing Then
                LembreteBO.IcSincronizando = True
                LembreteBO.DefinirBDados(LembreteBPBase.BDados)
                LembreteBO._salvar()
            End If

            ' Clearing the entry comes last, so it happens only when loading and, if a row was
            ' found, saving succeeded.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Lembrete", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one Lmc row, keyed by company, an auto-increment id and a coupon date, to the server.
    ''' </summary>
    Private Function _enviarLmc(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim IdAutoInc As String
        Dim DtCupom As String
        Dim LmcBP As BriviLio.Valor.LmcBP
        Dim LmcBPBase As BriviLio.Valor.LmcBP
        Dim LmcBO As BriviLio.Valor.LmcBO = Nothing

        Try

            LmcBP = New BriviLio.Valor.LmcBP(Me.LocalBDados, Me.usuarioVO)

            LmcBPBase = New BriviLio.Valor.LmcBP(Me.ServidorBDados, Me.usuarioVO)
            LmcBO = New BriviLio.Valor.LmcBO(LmcBPBase.BDados)

            ' Three-part key in the order company, id, date: "1;987;X" gives CdEmpresa "1",
            ' IdAutoInc "987" and DtCupom "X". The date is not parsed here, so its text format
            ' must be one that _obter accepts.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            IdAutoInc = VtrChave(1)
            DtCupom = VtrChave(2)

            ' A key with fewer than three parts has already failed on the indexing above and never
            ' reaches this lookup.
            LmcBO = LmcBP._obter(CdEmpresa, IdAutoInc, DtCupom)
            If LmcBO IsNot Nothing Then
                LmcBO.IcSincronizando = True
                LmcBO.DefinirBDados(LmcBPBase.BDados)
                LmcBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Lmc", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LmcEmAndamento row using the same three-part key layout as Lmc, but through the
    ''' LmcEmAndamento BP and BO types.
    ''' </summary>
    Private Function _enviarLmcEmAndamento(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim IdAutoInc As String
        Dim DtCupom As String
        Dim LmcEmAndamentoBP As BriviLio.Valor.LmcEmAndamentoBP
        Dim LmcEmAndamentoBPBase As BriviLio.Valor.LmcEmAndamentoBP
        Dim LmcEmAndamentoBO As BriviLio.Valor.LmcEmAndamentoBO = Nothing

        Try

            LmcEmAndamentoBP = New BriviLio.Valor.LmcEmAndamentoBP(Me.LocalBDados, Me.usuarioVO)

            LmcEmAndamentoBPBase = New BriviLio.Valor.LmcEmAndamentoBP(Me.ServidorBDados, Me.usuarioVO)
            LmcEmAndamentoBO = New BriviLio.Valor.LmcEmAndamentoBO(LmcEmAndamentoBPBase.BDados)

            ' Element order is company, auto-increment id, coupon date, matching the argument
            ' order of _obter below.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            IdAutoInc = VtrChave(1)
            DtCupom = VtrChave(2)

            LmcEmAndamentoBO = LmcEmAndamentoBP._obter(CdEmpresa, IdAutoInc, DtCupom)
            If LmcEmAndamentoBO IsNot Nothing Then
                LmcEmAndamentoBO.IcSincronizando = True
                LmcEmAndamentoBO.DefinirBDados(LmcEmAndamentoBPBase.BDados)
                LmcEmAndamentoBO._salvar()
            End If

            ' If the row had disappeared locally the entry is still removed and True returned, as
            ' for the other tables.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LmcEmAndamento", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogDocumentoEmitidoECF row, which needs the longest key handled by these
    ''' functions.
    ''' </summary>
    Private Function _enviarLogDocumentoEmitidoECF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim DtCupom As String
        Dim NuCOO As String
        Dim NuSerieECF As String
        Dim LogDocumentoEmitidoECFBP As BriviLio.Valor.LogDocumentoEmitidoECFBP
        Dim LogDocumentoEmitidoECFBPBase As BriviLio.Valor.LogDocumentoEmitidoECFBP
        Dim LogDocumentoEmitidoECFBO As BriviLio.Valor.LogDocumentoEmitidoECFBO = Nothing

        Try

            LogDocumentoEmitidoECFBP = New BriviLio.Valor.LogDocumentoEmitidoECFBP(Me.LocalBDados, Me.usuarioVO)

            LogDocumentoEmitidoECFBPBase = New BriviLio.Valor.LogDocumentoEmitidoECFBP(Me.ServidorBDados, Me.usuarioVO)
            LogDocumentoEmitidoECFBO = New BriviLio.Valor.LogDocumentoEmitidoECFBO(LogDocumentoEmitidoECFBPBase.BDados)

            ' Four-part key in the order company, coupon date, COO number and ECF series:
            ' "2;X;123;S1" gives NuSerieECF "S1". A key with three parts fails at VtrChave(3) and
            ' yields False after logging.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            DtCupom = VtrChave(1)
            NuCOO = VtrChave(2)
            NuSerieECF = VtrChave(3)

            ' All four parts go to _obter as strings in the same order they were split.
            LogDocumentoEmitidoECFBO = LogDocumentoEmitidoECFBP._obter(CdEmpresa, DtCupom, NuCOO, NuSerieECF)
            If LogDocumentoEmitidoECFBO IsNot Nothing Then
                LogDocumentoEmitidoECFBO.IcSincronizando = True
                LogDocumentoEmitidoECFBO.DefinirBDados(LogDocumentoEmitidoECFBPBase.BDados)
                LogDocumentoEmitidoECFBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogDocumentoEmitidoECF", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogFechamentoDiario row, keyed by company and closing date, to the server.
    ''' </summary>
    Private Function _enviarLogFechamentoDiario(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim DtFechamento As String
        Dim LogFechamentoDiarioBP As BriviLio.Valor.LogFechamentoDiarioBP
        Dim LogFechamentoDiarioBPBase As BriviLio.Valor.LogFechamentoDiarioBP
        Dim LogFechamentoDiarioBO As BriviLio.Valor.LogFechamentoDiarioBO = Nothing

        Try

            LogFechamentoDiarioBP = New BriviLio.Valor.LogFechamentoDiarioBP(Me.LocalBDados, Me.usuarioVO)

            LogFechamentoDiarioBPBase = New BriviLio.Valor.LogFechamentoDiarioBP(Me.ServidorBDados, Me.usuarioVO)
            LogFechamentoDiarioBO = New BriviLio.Valor.LogFechamentoDiarioBO(LogFechamentoDiarioBPBase.BDados)

            ' For "5;X", CdEmpresa is "5" and DtFechamento is "X"; the date stays text and is
            ' handed unchanged to _obter.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            DtFechamento = VtrChave(1)

            LogFechamentoDiarioBO = LogFechamentoDiarioBP._obter(CdEmpresa, DtFechamento)
            If LogFechamentoDiarioBO IsNot Nothing Then
                LogFechamentoDiarioBO.IcSincronizando = True
                LogFechamentoDiarioBO.DefinirBDados(LogFechamentoDiarioBPBase.BDados)
                LogFechamentoDiarioBO._salvar()
            End If

            ' Runs only after the optional save finished without an exception.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogFechamentoDiario", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogLiberacaoBico row, keyed by company and the log's own id, to the server.
    ''' </summary>
    Private Function _enviarLogLiberacaoBico(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim IdLogLiberacaoBico As String
        Dim LogLiberacaoBicoBP As BriviLio.Valor.LogLiberacaoBicoBP
        Dim LogLiberacaoBicoBPBase As BriviLio.Valor.LogLiberacaoBicoBP
        Dim LogLiberacaoBicoBO As BriviLio.Valor.LogLiberacaoBicoBO = Nothing

        Try

            LogLiberacaoBicoBP = New BriviLio.Valor.LogLiberacaoBicoBP(Me.LocalBDados, Me.usuarioVO)

            LogLiberacaoBicoBPBase = New BriviLio.Valor.LogLiberacaoBicoBP(Me.ServidorBDados, Me.usuarioVO)
            LogLiberacaoBicoBO = New BriviLio.Valor.LogLiberacaoBicoBO(LogLiberacaoBicoBPBase.BDados)

            ' Two-part key: element 0 is the company and element 1 the log id, both kept as
            ' strings.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            IdLogLiberacaoBico = VtrChave(1)

            LogLiberacaoBicoBO = LogLiberacaoBicoBP._obter(CdEmpresa, IdLogLiberacaoBico)
            If LogLiberacaoBicoBO IsNot Nothing Then
                LogLiberacaoBicoBO.IcSincronizando = True
                LogLiberacaoBicoBO.DefinirBDados(LogLiberacaoBicoBPBase.BDados)
                ' The save uses the server connection set just before it; if the server rejects
                ' it, the entry stays for a later run.
                LogLiberacaoBicoBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogLiberacaoBico", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogNtkConvencional row, keyed by company and NSUHOST, to the server.
    ''' </summary>
    Private Function _enviarLogNtkConvencional(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim NSUHOST As String
        Dim LogNtkConvencionalBP As BriviLio.Valor.LogNtkConvencionalBP
        Dim LogNtkConvencionalBPBase As BriviLio.Valor.LogNtkConvencionalBP
        Dim LogNtkConvencionalBO As BriviLio.Valor.LogNtkConvencionalBO = Nothing

        Try

            LogNtkConvencionalBP = New BriviLio.Valor.LogNtkConvencionalBP(Me.LocalBDados, Me.usuarioVO)

            LogNtkConvencionalBPBase = New BriviLio.Valor.LogNtkConvencionalBP(Me.ServidorBDados, Me.usuarioVO)
            LogNtkConvencionalBO = New BriviLio.Valor.LogNtkConvencionalBO(LogNtkConvencionalBPBase.BDados)

            ' For "4;000777", NSUHOST is "000777"; it is kept as a string, so leading zeros reach
            ' _obter intact.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            NSUHOST = VtrChave(1)

            LogNtkConvencionalBO = LogNtkConvencionalBP._obter(CdEmpresa, NSUHOST)
            If LogNtkConvencionalBO IsNot Nothing Then
                LogNtkConvencionalBO.IcSincronizando = True
                LogNtkConvencionalBO.DefinirBDados(LogNtkConvencionalBPBase.BDados)
                LogNtkConvencionalBO._salvar()
            End If

            ' Deletion of the entry is the last step before returning True.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogNtkConvencional", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogNtkPosWeb row; the key layout is the same company;NSUHOST pair as
    ''' LogNtkConvencional, but the row comes from the LogNtkPosWeb table types.
    ''' </summary>
    Private Function _enviarLogNtkPosWeb(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim NSUHOST As String
        Dim LogNtkPosWebBP As BriviLio.Valor.LogNtkPosWebBP
        Dim LogNtkPosWebBPBase As BriviLio.Valor.LogNtkPosWebBP
        Dim LogNtkPosWebBO As BriviLio.Valor.LogNtkPosWebBO = Nothing

        Try

            LogNtkPosWebBP = New BriviLio.Valor.LogNtkPosWebBP(Me.LocalBDados, Me.usuarioVO)

            LogNtkPosWebBPBase = New BriviLio.Valor.LogNtkPosWebBP(Me.ServidorBDados, Me.usuarioVO)
            LogNtkPosWebBO = New BriviLio.Valor.LogNtkPosWebBO(LogNtkPosWebBPBase.BDados)

            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            NSUHOST = VtrChave(1)

            ' The lookup runs only on the local BP; the server BP is used solely for its
            ' connection.
            LogNtkPosWebBO = LogNtkPosWebBP._obter(CdEmpresa, NSUHOST)
            If LogNtkPosWebBO IsNot Nothing Then
                LogNtkPosWebBO.IcSincronizando = True
                LogNtkPosWebBO.DefinirBDados(LogNtkPosWebBPBase.BDados)
                LogNtkPosWebBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogNtkPosWeb", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Same rethrow rule as the other tables: only the two connection-loss messages
            ' propagate.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogPrecoProduto row, keyed by company, product and alteration date, to the server.
    ''' </summary>
    Private Function _enviarLogPrecoProduto(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim CdProduto As String
        Dim DtAlteracao As String
        Dim LogPrecoProdutoBP As BriviLio.Valor.LogPrecoProdutoBP
        Dim LogPrecoProdutoBPBase As BriviLio.Valor.LogPrecoProdutoBP
        Dim LogPrecoProdutoBO As BriviLio.Valor.LogPrecoProdutoBO = Nothing

        Try

            LogPrecoProdutoBP = New BriviLio.Valor.LogPrecoProdutoBP(Me.LocalBDados, Me.usuarioVO)

            LogPrecoProdutoBPBase = New BriviLio.Valor.LogPrecoProdutoBP(Me.ServidorBDados, Me.usuarioVO)
            LogPrecoProdutoBO = New BriviLio.Valor.LogPrecoProdutoBO(LogPrecoProdutoBPBase.BDados)

            ' Three-part key in the order company, product, date: "1;A10;X" gives CdProduto "A10"
            ' and DtAlteracao "X". Extra parts beyond the third are ignored.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            CdProduto = VtrChave(1)
            DtAlteracao = VtrChave(2)

            ' Because the date is part of the key, each price change is looked up as its own row.
            LogPrecoProdutoBO = LogPrecoProdutoBP._obter(CdEmpresa, CdProduto, DtAlteracao)
            If LogPrecoProdutoBO IsNot Nothing Then
                LogPrecoProdutoBO.IcSincronizando = True
                LogPrecoProdutoBO.DefinirBDados(LogPrecoProdutoBPBase.BDados)
                LogPrecoProdutoBO._salvar()
            End If

            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogPrecoProduto", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Sends one LogSiTefConvencional row, keyed by company and NSUHOST, to the server.
    ''' </summary>
    Private Function _enviarLogSiTefConvencional(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Dim VtrChave() As String
        Dim CdEmpresa As String
        Dim NSUHOST As String
        Dim LogSiTefConvencionalBP As BriviLio.Valor.LogSiTefConvencionalBP
        Dim LogSiTefConvencionalBPBase As BriviLio.Valor.LogSiTefConvencionalBP
        Dim LogSiTefConvencionalBO As BriviLio.Valor.LogSiTefConvencionalBO = Nothing

        Try

            LogSiTefConvencionalBP = New BriviLio.Valor.LogSiTefConvencionalBP(Me.LocalBDados, Me.usuarioVO)

            LogSiTefConvencionalBPBase = New BriviLio.Valor.LogSiTefConvencionalBP(Me.ServidorBDados, Me.usuarioVO)
            LogSiTefConvencionalBO = New BriviLio.Valor.LogSiTefConvencionalBO(LogSiTefConvencionalBPBase.BDados)

            ' Element 1 is the NSUHOST value; a key without a second part throws here and the
            ' function returns False after logging.
            VtrChave = SincronizacaoBO.DsChave.Split(";")
            CdEmpresa = VtrChave(0)
            NSUHOST = VtrChave(1)

            LogSiTefConvencionalBO = LogSiTefConvencionalBP._obter(CdEmpresa, NSUHOST)
            If LogSiTefConvencionalBO IsNot Nothing Then
                LogSiTefConvencionalBO.IcSincronizando = True
                LogSiTefConvencionalBO.DefinirBDados(LogSiTefConvencionalBPBase.BDados)
                LogSiTefConvencionalBO._salvar()
            End If

            ' Reached only when every earlier step succeeded, so a failed server write keeps the
            ' synchronization entry.
            Me._excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogSiTefConvencional", ex.Message, Comum.Enumerador.AndamentoProcessamento.EnviadoServidor, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            End If

            ' Non-connection errors end the call with False, and the entry is left undeleted.
            Return False

        End Try

    End Function
#End Region

#End Region

End Class
