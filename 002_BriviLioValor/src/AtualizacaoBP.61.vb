' Copies single records named in local sync entries from LocalBDados to ServidorBDados, one table
' per method. Each method splits the entry's DsChave on ';' into key parts and reads the row
' through a BP built on LocalBDados. If the row exists, the method flags it IcSincronizando,
' points the object at the BDados of a second BP built on ServidorBDados, and saves it there. It
' then deletes the local sync entry through _excluirSincronizacaoLocal and returns True. On
' failure it raises Andamento and logs the error, then rethrows if the message matches one of two
' connection-loss texts. Any other failure makes it return False.
Imports BriviLio.Valor.BD
Imports DFe.Classes
Imports System.Transactions

Partial Public Class AtualizacaoBP

#Region "Propriedades"

#End Region

#Region "Eventos"

#End Region

#Region "Métodos"
#Region "CarregarSincronizacao"
    ''' <summary>
    ''' Sends one ServicoTransporte row keyed by filial and number, e.g. DsChave "001;55".
    ''' QtTotalDeRegistro and QtRegistroProcessado are used only in the Andamento event raised on
    ''' failure. True means the row was sent, or was absent, and its sync entry was removed. False
    ''' means a non-connection error left the entry in the local table.
    ''' </summary>
    Private Function _enviarServicoTransporte(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim CdFilial As String
        Dim NrServicoTransporte As String
        Dim ServicoTransporteBO As ServicoTransporteBO = Nothing

        Try
            ' Two BPs are needed: this one reads from LocalBDados, and the second exists only so
            ' its BDados can be handed to the object before saving.
            Dim ServicoTransporteBP As ServicoTransporteBP = New ServicoTransporteBP(LocalBDados, usuarioVO)
            Dim oServicoTransporteBP As ServicoTransporteBP = New ServicoTransporteBP(ServidorBDados, usuarioVO)
            ServicoTransporteBO = New ServicoTransporteBO(oServicoTransporteBP.BDados)

            ' "001;55" gives Chave(0)="001" and Chave(1)="55". A key without a ';', such as "001",
            ' makes Chave(1) throw IndexOutOfRangeException, and the Catch turns that into False.
            ' Any parts after the second are ignored.
            Chave = SincronizacaoBO.DsChave.Split(";")
            CdFilial = Chave(0)
            NrServicoTransporte = Chave(1)

            ' This call replaces the object built just above with the one read from the local
            ' database, or with Nothing when no row matches the key.
            ServicoTransporteBO = ServicoTransporteBP._obter(CdFilial, NrServicoTransporte)

            ' When no local row exists, nothing is sent, yet the sync entry is still deleted below
            ' and the method returns True.
            If Not ServicoTransporteBO Is Nothing Then
                ServicoTransporteBO.IcSincronizando = True
                ' The rebind has to come before _salvar so the save goes to ServidorBDados.
                ' Without it, _salvar would use whatever BDados the object carried from _obter.
                ServicoTransporteBO.DefinirBDados(oServicoTransporteBP.BDados)
                ServicoTransporteBO._salvar()
            End If

            ' The entry is deleted only after the save has returned. Any exception from the split,
            ' read or save skips this line, so the entry stays queued in the local table.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' This reports the failed table and the error text together with the processed and
            ' total counts the caller passed in. The 3 is passed unchanged by every method here.
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ServicoTransporte", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Matching is by substring of the exact Portuguese message text. These two connection
            ' failures propagate to the caller instead of being reduced to False, while every
            ' other error, such as a malformed key or a failed save, returns False.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for SisTubulacao, keyed by filial and tubulação code. For example, "3;12" reads
    ''' the row with Cdfilia "3" and Cdsistubulacao "12".
    ''' </summary>
    Private Function _enviarSisTubulacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim Cdsistubulacao As String
        Dim SisTubulacaoBO As SisTubulacaoBO = Nothing

        Try
            Dim SisTubulacaoBP As SisTubulacaoBP = New SisTubulacaoBP(LocalBDados, usuarioVO)
            Dim oSisTubulacaoBP As SisTubulacaoBP = New SisTubulacaoBP(ServidorBDados, usuarioVO)
            SisTubulacaoBO = New SisTubulacaoBO(oSisTubulacaoBP.BDados)

            ' Only the first two parts are used. A key with one part fails on Chave(1) and the
            ' method returns False.
            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            Cdsistubulacao = Chave(1)

            SisTubulacaoBO = SisTubulacaoBP._obter(Cdfilia, Cdsistubulacao)

            ' A missing local row still counts as success, so the entry is removed without any
            ' server write.
            If Not SisTubulacaoBO Is Nothing Then
                SisTubulacaoBO.IcSincronizando = True
                SisTubulacaoBO.DefinirBDados(oSisTubulacaoBP.BDados)
                SisTubulacaoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SisTubulacao", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' This is the same rethrow rule as the other methods: only the two connection-loss
            ' messages escape, and everything else returns False with the entry kept.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for SubGrupoContaDRE, keyed by filial and subgroup code. "2;40" gives Cdfilia "2"
    ''' and CdSubGrupo "40".
    ''' </summary>
    Private Function _enviarSubGrupoContaDRE(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim CdSubGrupo As String
        Dim SubGrupoContaDREBO As SubGrupoContaDREBO = Nothing

        Try
            Dim SubGrupoContaDREBP As SubGrupoContaDREBP = New SubGrupoContaDREBP(LocalBDados, usuarioVO)
            Dim oSubGrupoContaDREBP As SubGrupoContaDREBP = New SubGrupoContaDREBP(ServidorBDados, usuarioVO)
            SubGrupoContaDREBO = New SubGrupoContaDREBO(oSubGrupoContaDREBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            CdSubGrupo = Chave(1)

            ' The read uses the local BP, so the row's values come from LocalBDados. Only the save
            ' below goes to the server.
            SubGrupoContaDREBO = SubGrupoContaDREBP._obter(Cdfilia, CdSubGrupo)

            If Not SubGrupoContaDREBO Is Nothing Then
                SubGrupoContaDREBO.IcSincronizando = True
                ' The object's BDados must be switched before _salvar, or the write would not
                ' target ServidorBDados.
                SubGrupoContaDREBO.DefinirBDados(oSubGrupoContaDREBP.BDados)
                SubGrupoContaDREBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela SubGrupoContaDRE", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for Tanque, keyed by filial and tank code. "1;7" reads tank "7" of filial "1"
    ''' locally and saves it to the server if it is found.
    ''' </summary>
    Private Function _enviarTanque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim CdTanque As String
        Dim TanqueBO As TanqueBO = Nothing

        Try
            Dim TanqueBP As TanqueBP = New TanqueBP(LocalBDados, usuarioVO)
            Dim oTanqueBP As TanqueBP = New TanqueBP(ServidorBDados, usuarioVO)
            TanqueBO = New TanqueBO(oTanqueBP.BDados)

            ' Exactly two parts are read. A key like "1;7;9" still sends tank "7", because the
            ' third part is ignored.
            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            CdTanque = Chave(1)

            TanqueBO = TanqueBP._obter(Cdfilia, CdTanque)

            If Not TanqueBO Is Nothing Then
                TanqueBO.IcSincronizando = True
                TanqueBO.DefinirBDados(oTanqueBP.BDados)
                TanqueBO._salvar()
            End If

            ' Deletion happens whether or not the tank existed locally, so a deleted local tank
            ' simply drops its sync entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Tanque", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TanqueDesativado, but the key has three parts in the order boca, start date,
    ''' tank. This order must match the parameter order of _obter below.
    ''' </summary>
    Private Function _enviarTanqueDesativado(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim NrBoca As String
        Dim DtInicio As String
        Dim CdTanque As String
        Dim TanqueDesativadoBO As TanqueDesativadoBO = Nothing

        Try
            Dim TanqueDesativadoBP As TanqueDesativadoBP = New TanqueDesativadoBP(LocalBDados, usuarioVO)
            Dim oTanqueDesativadoBP As TanqueDesativadoBP = New TanqueDesativadoBP(ServidorBDados, usuarioVO)
            TanqueDesativadoBO = New TanqueDesativadoBO(oTanqueDesativadoBP.BDados)

            ' "4;D;9" gives NrBoca "4", DtInicio "D" and CdTanque "9". DtInicio stays a string and
            ' is passed to _obter without any date parsing here. A key with only two parts throws
            ' on Chave(2) and returns False.
            Chave = SincronizacaoBO.DsChave.Split(";")
            NrBoca = Chave(0)
            DtInicio = Chave(1)
            CdTanque = Chave(2)

            ' The three parts are passed positionally, so a sync entry written in a different
            ' order would look up the wrong row or none at all.
            TanqueDesativadoBO = TanqueDesativadoBP._obter(NrBoca, DtInicio, CdTanque)

            If Not TanqueDesativadoBO Is Nothing Then
                TanqueDesativadoBO.IcSincronizando = True
                TanqueDesativadoBO.DefinirBDados(oTanqueDesativadoBP.BDados)
                TanqueDesativadoBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TanqueDesativado", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TarefaIdentificacaoRFIDAutomacao, with a three-part key: filial, plate, task
    ''' id. "1;ABC;5" reads task "5" for plate "ABC" in filial "1".
    ''' </summary>
    Private Function _enviarTarefaIdentificacaoRFIDAutomacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim NrPlaca As String
        Dim IdtarefaIdentificacaoRFIDAutomacao As String
        Dim TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO = Nothing

        Try
            Dim TarefaIdentificacaoRFIDAutomacaoBP As TarefaIdentificacaoRFIDAutomacaoBP = New TarefaIdentificacaoRFIDAutomacaoBP(LocalBDados, usuarioVO)
            Dim oTarefaIdentificacaoRFIDAutomacaoBP As TarefaIdentificacaoRFIDAutomacaoBP = New TarefaIdentificacaoRFIDAutomacaoBP(ServidorBDados, usuarioVO)
            TarefaIdentificacaoRFIDAutomacaoBO = New TarefaIdentificacaoRFIDAutomacaoBO(oTarefaIdentificacaoRFIDAutomacaoBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            NrPlaca = Chave(1)
            ' The task id is kept as a string, as it arrives in DsChave. No numeric conversion
            ' happens in this method.
            IdtarefaIdentificacaoRFIDAutomacao = Chave(2)

            TarefaIdentificacaoRFIDAutomacaoBO = TarefaIdentificacaoRFIDAutomacaoBP._obter(Cdfilia, NrPlaca, IdtarefaIdentificacaoRFIDAutomacao)

            If Not TarefaIdentificacaoRFIDAutomacaoBO Is Nothing Then
                TarefaIdentificacaoRFIDAutomacaoBO.IcSincronizando = True
                TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(oTarefaIdentificacaoRFIDAutomacaoBP.BDados)
                TarefaIdentificacaoRFIDAutomacaoBO._salvar()
            End If

            ' Removal of the entry depends only on the read and save completing without an
            ' exception, not on a row being found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TarefaIdentificacaoRFIDAutomacao", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TecBan, with a three-part key: filial, TecBan date text, installment number.
    ''' "2;X;3" reads installment "3" for date text "X".
    ''' </summary>
    Private Function _enviarTecBan(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim DtTecban As String
        Dim NrParcela As String
        Dim TecBanBO As TecBanBO = Nothing

        Try
            Dim TecBanBP As TecBanBP = New TecBanBP(LocalBDados, usuarioVO)
            Dim oTecBanBP As TecBanBP = New TecBanBP(ServidorBDados, usuarioVO)
            TecBanBO = New TecBanBO(oTecBanBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            DtTecban = Chave(1)
            ' Missing a third part raises IndexOutOfRangeException on this line, which the Catch
            ' converts to False without deleting the entry.
            NrParcela = Chave(2)

            TecBanBO = TecBanBP._obter(Cdfilia, DtTecban, NrParcela)

            If Not TecBanBO Is Nothing Then
                TecBanBO.IcSincronizando = True
                TecBanBO.DefinirBDados(oTecBanBP.BDados)
                TecBanBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TecBan", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TEFHouse, keyed by filial alone, so only Chave(0) is used. A DsChave without
    ''' ';' works here, unlike in the two-part methods.
    ''' </summary>
    Private Function _enviarTEFHouse(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim CdFilial As String
        Dim TEFHouseBO As TEFHouseBO = Nothing

        Try
            Dim TEFHouseBP As TEFHouseBP = New TEFHouseBP(LocalBDados, usuarioVO)
            Dim oTEFHouseBP As TEFHouseBP = New TEFHouseBP(ServidorBDados, usuarioVO)
            TEFHouseBO = New TEFHouseBO(oTEFHouseBP.BDados)

            ' Split on a key without ';' returns a one-element array holding the whole string, so
            ' "001" gives CdFilial "001". Any extra parts are ignored.
            Chave = SincronizacaoBO.DsChave.Split(";")
            CdFilial = Chave(0)

            ' There is at most one TEFHouse row per filial for this lookup, because _obter
            ' receives no other key part.
            TEFHouseBO = TEFHouseBP._obter(CdFilial)

            If Not TEFHouseBO Is Nothing Then
                TEFHouseBO.IcSincronizando = True
                TEFHouseBO.DefinirBDados(oTEFHouseBP.BDados)
                TEFHouseBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TEFHouse", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TerminalDescarga, keyed by filial and terminal code. "1;20" reads terminal
    ''' "20" of filial "1" and saves it to the server when present.
    ''' </summary>
    Private Function _enviarTerminalDescarga(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim Cdterminaldescarga As String
        Dim TerminalDescargaBO As TerminalDescargaBO = Nothing

        Try
            Dim TerminalDescargaBP As TerminalDescargaBP = New TerminalDescargaBP(LocalBDados, usuarioVO)
            Dim oTerminalDescargaBP As TerminalDescargaBP = New TerminalDescargaBP(ServidorBDados, usuarioVO)
            TerminalDescargaBO = New TerminalDescargaBO(oTerminalDescargaBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            Cdterminaldescarga = Chave(1)

            ' The read comes from the local BP. The server BP never reads here; it only
            ' contributes its BDados for the save.
            TerminalDescargaBO = TerminalDescargaBP._obter(Cdfilia, Cdterminaldescarga)

            If Not TerminalDescargaBO Is Nothing Then
                TerminalDescargaBO.IcSincronizando = True
                TerminalDescargaBO.DefinirBDados(oTerminalDescargaBP.BDados)
                TerminalDescargaBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TerminalDescarga", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TerminalTEF, keyed by filial and terminal code. "5;2" gives Cdfilia "5" and
    ''' Cdterminal "2".
    ''' </summary>
    Private Function _enviarTerminalTEF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim Cdfilia As String
        Dim Cdterminal As String
        Dim TerminalTEFBO As TerminalTEFBO = Nothing

        Try
            Dim TerminalTEFBP As TerminalTEFBP = New TerminalTEFBP(LocalBDados, usuarioVO)
            Dim oTerminalTEFBP As TerminalTEFBP = New TerminalTEFBP(ServidorBDados, usuarioVO)
            TerminalTEFBO = New TerminalTEFBO(oTerminalTEFBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            Cdfilia = Chave(0)
            Cdterminal = Chave(1)

            TerminalTEFBO = TerminalTEFBP._obter(Cdfilia, Cdterminal)

            If Not TerminalTEFBO Is Nothing Then
                TerminalTEFBO.IcSincronizando = True
                TerminalTEFBO.DefinirBDados(oTerminalTEFBP.BDados)
                TerminalTEFBO._salvar()
            End If

            ' Reached only after a successful save or a missing row. After this point the method
            ' returns True and the entry is gone from the local table.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TerminalTEF", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TermoLMC, keyed only by the term number in Chave(0). "10" and "10;x" both look
    ''' up term "10".
    ''' </summary>
    Private Function _enviarTermoLMC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim NrTermo As String
        Dim TermoLMCBO As TermoLMCBO = Nothing

        Try
            Dim TermoLMCBP As TermoLMCBP = New TermoLMCBP(LocalBDados, usuarioVO)
            Dim oTermoLMCBP As TermoLMCBP = New TermoLMCBP(ServidorBDados, usuarioVO)
            TermoLMCBO = New TermoLMCBO(oTermoLMCBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            NrTermo = Chave(0)

            ' A Nothing result means no local term with that number. The sync entry is still
            ' removed and the method returns True.
            TermoLMCBO = TermoLMCBP._obter(NrTermo)

            If Not TermoLMCBO Is Nothing Then
                TermoLMCBO.IcSincronizando = True
                TermoLMCBO.DefinirBDados(oTermoLMCBP.BDados)
                TermoLMCBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TermoLMC", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same flow for TipoApuracaoPisCofins, keyed only by the apuração type code in Chave(0).
    ''' </summary>
    Private Function _enviarTipoApuracaoPisCofins(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Dim Chave() As String
        Dim CdTipoApuracao As String
        Dim TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO = Nothing

        Try
            Dim TipoApuracaoPisCofinsBP As TipoApuracaoPisCofinsBP = New TipoApuracaoPisCofinsBP(LocalBDados, usuarioVO)
            Dim oTipoApuracaoPisCofinsBP As TipoApuracaoPisCofinsBP = New TipoApuracaoPisCofinsBP(ServidorBDados, usuarioVO)
            TipoApuracaoPisCofinsBO = New TipoApuracaoPisCofinsBO(oTipoApuracaoPisCofinsBP.BDados)

            Chave = SincronizacaoBO.DsChave.Split(";")
            CdTipoApuracao = Chave(0)

            ' The lookup has a single part, so a type code that itself contained ';' would be cut
            ' at the first one before the lookup.
            TipoApuracaoPisCofinsBO = TipoApuracaoPisCofinsBP._obter(CdTipoApuracao)

            If Not TipoApuracaoPisCofinsBO Is Nothing Then
                TipoApuracaoPisCofinsBO.IcSincronizando = True
                TipoApuracaoPisCofinsBO.DefinirBDados(oTipoApuracaoPisCofinsBP.BDados)
                TipoApuracaoPisCofinsBO._salvar()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela TipoApuracaoPisCofins", ex.Message, 3, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' As in every method here, only these two connection-loss messages propagate. Any
            ' other failure is logged, reported through Andamento and returned as False, with the
            ' sync entry left in place.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse _
               ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex
            Else
                Return False
            End If
        End Try
    End Function

#End Region

#End Region

End Class
