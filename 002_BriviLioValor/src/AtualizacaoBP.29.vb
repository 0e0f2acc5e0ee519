' Copies single records named by server-side synchronization entries from the server database
' (ServidorBDados) into the local database (LocalBDados), with one private function per table
' following the same path. Each function splits the entry's DsChave on semicolons into key parts
' and reads the record through a business process bound to the server. It then repoints the loaded
' object to the local database, sets IcSincronizando, saves it, and deletes the entry on the
' server. Failures raise the Andamento event and go to the text error log; two connection-loss
' messages are rethrown, and any other error returns False. All functions share ServidorBDados,
' LocalBDados, usuarioVO and _excluirSincronizacaoServidor.
Imports System.Net.Sockets
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class AtualizacaoBP


#Region "Propriedades"

#End Region

#Region "Receber Sincronizacao"

    ''' <summary>
    ''' Receives one ServicoTransporte record. The two counters appear only in the error report, so
    ''' a failure shows the caller's progress position. Returns True once the record is saved
    ''' locally, or found absent on the server, and its entry is removed.
    ''' </summary>
    Private Function _receberServicoTransporte(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim ServicoTransporteBO As ServicoTransporteBO = Nothing
        Try

            Dim ServicoTransporteBPOrigem As New ServicoTransporteBP(ServidorBDados, usuarioVO)
            Dim ServicoTransporteBPDestino As New ServicoTransporteBP(LocalBDados, usuarioVO)

            ' This instance is replaced by the result of _obter a few lines down, so the object
            ' that gets saved is always the one read from the server.
            ServicoTransporteBO = New ServicoTransporteBO(LocalBDados)

            ' DsChave holds the key values joined by semicolons, in the order this table's _obter
            ' takes them: code first, company second, e.g. "15;2" gives "15" and "2". Fewer than
            ' two parts makes dsChave(1) throw IndexOutOfRangeException, which lands in the Catch
            ' and returns False. Extra parts are ignored.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim ServicoTransporteCodigoStr As String = dsChave(0)
            Dim IdEmpresaStr As String = dsChave(1)


            ' Nothing means the record is not on the server. Nothing is written locally, but the
            ' entry is still deleted below, so the entry is consumed either way.
            ServicoTransporteBO = ServicoTransporteBPOrigem._obter(ServicoTransporteCodigoStr, IdEmpresaStr)

            If ServicoTransporteBO IsNot Nothing Then

                ' Set before the save so that _salvar runs with the object marked as arriving
                ' through synchronization.
                ServicoTransporteBO.IcSincronizando = True
                ' The object was loaded through a business process bound to ServidorBDados;
                ' repointing it to LocalBDados is what sends the following _salvar to the local
                ' database.
                ServicoTransporteBO.DefinirBDados(LocalBDados)
                ServicoTransporteBO._salvar()

            End If


            ' Reached only after the local save returns. If _obter or _salvar throws, this line is
            ' skipped and the entry stays on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The Erro state plus ex.Message lets the listener show the failing table and the
            ' reason; raising the event does not by itself stop anything.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela ServicoTransporte", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' The test compares exact message text, so only these two wordings of a closed or
            ' remotely cancelled connection are rethrown. The same failure worded differently goes
            ' to Return False like any per-record error. Rethrowing hands a lost connection to the
            ' caller instead of reporting it as this record's False result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Same receive path for SisTubulacao; only the key layout differs from the function above.
    ''' </summary>
    Private Function _receberSisTubulacao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim SisTubulacaoBO As SisTubulacaoBO = Nothing
        Try

            Dim SisTubulacaoBPOrigem As New SisTubulacaoBP(ServidorBDados, usuarioVO)
            Dim SisTubulacaoBPDestino As New SisTubulacaoBP(LocalBDados, usuarioVO)

            SisTubulacaoBO = New SisTubulacaoBO(LocalBDados)

            ' The company comes first here, the reverse of ServicoTransporte: "2;7" passes
            ' IdEmpresa "2" and IdSisTubulacao "7" to _obter. Swapped parts would look up a
            ' different record or none.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaStr As String = dsChave(0)
            Dim IdSisTubulacaoStr As String = dsChave(1)


            SisTubulacaoBO = SisTubulacaoBPOrigem._obter(IdEmpresaStr, IdSisTubulacaoStr)

            If SisTubulacaoBO IsNot Nothing Then

                SisTubulacaoBO.IcSincronizando = True
                SisTubulacaoBO.DefinirBDados(LocalBDados)
                SisTubulacaoBO._salvar()

            End If


            ' A record missing on the server still ends here and returns True, so the result does
            ' not tell a copied record from a skipped one.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SisTubulacao", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one SubGrupoContaDRE record, keyed by subgroup and its group.
    ''' </summary>
    Private Function _receberSubGrupoContaDRE(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim SubGrupoContaDREBO As SubGrupoContaDREBO = Nothing
        Try

            Dim SubGrupoContaDREBPOrigem As New SubGrupoContaDREBP(ServidorBDados, usuarioVO)
            Dim SubGrupoContaDREBPDestino As New SubGrupoContaDREBP(LocalBDados, usuarioVO)

            SubGrupoContaDREBO = New SubGrupoContaDREBO(LocalBDados)

            ' The subgroup id comes before its group id. Both parts are passed to _obter as
            ' strings without being parsed here.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdSubGrupoContaDREStr As String = dsChave(0)
            Dim IdGrupoContaDREStr As String = dsChave(1)


            SubGrupoContaDREBO = SubGrupoContaDREBPOrigem._obter(IdSubGrupoContaDREStr, IdGrupoContaDREStr)

            If SubGrupoContaDREBO IsNot Nothing Then

                SubGrupoContaDREBO.IcSincronizando = True
                SubGrupoContaDREBO.DefinirBDados(LocalBDados)
                SubGrupoContaDREBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            ' The step text names the table, and it is the only part of the event that tells the
            ' listener which receive function failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela SubGrupoContaDRE", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one Tanque record, keyed by tank and pipe.
    ''' </summary>
    Private Function _receberTanque(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TanqueBO As TanqueBO = Nothing
        Try

            Dim TanqueBPOrigem As New TanqueBP(ServidorBDados, usuarioVO)
            Dim TanqueBPDestino As New TanqueBP(LocalBDados, usuarioVO)

            TanqueBO = New TanqueBO(LocalBDados)

            ' Tank id then pipe id, e.g. "4;1" gives IdTanque "4" and IdTubulacao "1".
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdTanqueStr As String = dsChave(0)
            Dim IdTubulacaoStr As String = dsChave(1)


            TanqueBO = TanqueBPOrigem._obter(IdTanqueStr, IdTubulacaoStr)

            If TanqueBO IsNot Nothing Then

                TanqueBO.IcSincronizando = True
                TanqueBO.DefinirBDados(LocalBDados)
                TanqueBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela Tanque", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TanqueDesativado record; the key has three parts, so entries written with two
    ''' fail instead of loading.
    ''' </summary>
    Private Function _receberTanqueDesativado(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TanqueDesativadoBO As TanqueDesativadoBO = Nothing
        Try

            Dim TanqueDesativadoBPOrigem As New TanqueDesativadoBP(ServidorBDados, usuarioVO)
            Dim TanqueDesativadoBPDestino As New TanqueDesativadoBP(LocalBDados, usuarioVO)

            TanqueDesativadoBO = New TanqueDesativadoBO(LocalBDados)

            ' Tank id, deactivation date, then pipe id. The date travels as the text stored in
            ' DsChave and reaches _obter unchanged. A missing third part makes dsChave(2) throw,
            ' and the function returns False.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdTanqueStr As String = dsChave(0)
            Dim DtTanqueDesativadoStr As String = dsChave(1)
            Dim IdTubulacaoStr As String = dsChave(2)


            TanqueDesativadoBO = TanqueDesativadoBPOrigem._obter(IdTanqueStr, DtTanqueDesativadoStr, IdTubulacaoStr)

            If TanqueDesativadoBO IsNot Nothing Then

                TanqueDesativadoBO.IcSincronizando = True
                TanqueDesativadoBO.DefinirBDados(LocalBDados)
                TanqueDesativadoBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TanqueDesativado", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TarefaIdentificacaoRFIDAutomacao record through a three-part key.
    ''' </summary>
    Private Function _receberTarefaIdentificacaoRFIDAutomacao(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TarefaIdentificacaoRFIDAutomacaoBO As TarefaIdentificacaoRFIDAutomacaoBO = Nothing
        Try

            Dim TarefaIdentificacaoRFIDAutomacaoBPOrigem As New TarefaIdentificacaoRFIDAutomacaoBP(ServidorBDados, usuarioVO)
            Dim TarefaIdentificacaoRFIDAutomacaoBPDestino As New TarefaIdentificacaoRFIDAutomacaoBP(LocalBDados, usuarioVO)

            TarefaIdentificacaoRFIDAutomacaoBO = New TarefaIdentificacaoRFIDAutomacaoBO(LocalBDados)

            ' Task id, company, then date. Unlike TanqueDesativado, the date is the last part
            ' here, so the layout cannot be copied between the two functions.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdTarefaIdentificacaoRFIDAutomacaoStr As String = dsChave(0)
            Dim IdEmpresaStr As String = dsChave(1)
            Dim DtTarefaIdentificacaoRFIDAutomacaoStr As String = dsChave(2)


            TarefaIdentificacaoRFIDAutomacaoBO = TarefaIdentificacaoRFIDAutomacaoBPOrigem._obter(IdTarefaIdentificacaoRFIDAutomacaoStr, IdEmpresaStr, DtTarefaIdentificacaoRFIDAutomacaoStr)

            If TarefaIdentificacaoRFIDAutomacaoBO IsNot Nothing Then

                TarefaIdentificacaoRFIDAutomacaoBO.IcSincronizando = True
                TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(LocalBDados)
                TarefaIdentificacaoRFIDAutomacaoBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TarefaIdentificacaoRFIDAutomacao", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            ' Connection checks are repeated in every function because each one catches its own
            ' exceptions; without them a dropped connection would be reduced to a False result.
            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TecBan record keyed by company, supplier CNPJ and TecBan id.
    ''' </summary>
    Private Function _receberTecBan(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TecBanBO As TecBanBO = Nothing
        Try

            Dim TecBanBPOrigem As New TecBanBP(ServidorBDados, usuarioVO)
            Dim TecBanBPDestino As New TecBanBP(LocalBDados, usuarioVO)

            TecBanBO = New TecBanBO(LocalBDados)

            ' Company, supplier CNPJ, then TecBan id. The CNPJ stays text, so leading zeros in the
            ' key reach _obter intact.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdEmpresaStr As String = dsChave(0)
            Dim NuCNPJFornecedorStr As String = dsChave(1)
            Dim IdTecBanStr As String = dsChave(2)


            TecBanBO = TecBanBPOrigem._obter(IdEmpresaStr, NuCNPJFornecedorStr, IdTecBanStr)

            If TecBanBO IsNot Nothing Then

                TecBanBO.IcSincronizando = True
                TecBanBO.DefinirBDados(LocalBDados)
                TecBanBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TecBan", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TEFHouse record identified by a single key value.
    ''' </summary>
    Private Function _receberTEFHouse(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TEFHouseBO As TEFHouseBO = Nothing
        Try

            Dim TEFHouseBPOrigem As New TEFHouseBP(ServidorBDados, usuarioVO)
            Dim TEFHouseBPDestino As New TEFHouseBP(LocalBDados, usuarioVO)

            TEFHouseBO = New TEFHouseBO(LocalBDados)

            ' Only dsChave(0) is read, so a DsChave without any semicolon is enough. A DsChave of
            ' Nothing throws on Split and ends in Return False.
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdTEFHouseStr As String = dsChave(0)


            TEFHouseBO = TEFHouseBPOrigem._obter(IdTEFHouseStr)

            If TEFHouseBO IsNot Nothing Then

                TEFHouseBO.IcSincronizando = True
                TEFHouseBO.DefinirBDados(LocalBDados)
                TEFHouseBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TEFHouse", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TerminalDescarga record keyed by terminal and company.
    ''' </summary>
    Private Function _receberTerminalDescarga(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TerminalDescargaBO As TerminalDescargaBO = Nothing
        Try

            Dim TerminalDescargaBPOrigem As New TerminalDescargaBP(ServidorBDados, usuarioVO)
            Dim TerminalDescargaBPDestino As New TerminalDescargaBP(LocalBDados, usuarioVO)

            TerminalDescargaBO = New TerminalDescargaBO(LocalBDados)

            ' Terminal id then company, the same order as ServicoTransporte, e.g. "3;2".
            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            Dim IdTerminalDescargaStr As String = dsChave(0)
            Dim IdEmpresaStr As String = dsChave(1)


            TerminalDescargaBO = TerminalDescargaBPOrigem._obter(IdTerminalDescargaStr, IdEmpresaStr)

            If TerminalDescargaBO IsNot Nothing Then

                TerminalDescargaBO.IcSincronizando = True
                TerminalDescargaBO.DefinirBDados(LocalBDados)
                TerminalDescargaBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TerminalDescarga", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TerminalTEF record keyed by terminal code and company.
    ''' </summary>
    Private Function _receberTerminalTEF(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TerminalTEFBO As TerminalTEFBO = Nothing
        Try

            Dim TerminalTEFBPOrigem As New TerminalTEFBP(ServidorBDados, usuarioVO)
            Dim TerminalTEFBPDestino As New TerminalTEFBP(LocalBDados, usuarioVO)

            TerminalTEFBO = New TerminalTEFBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' The terminal code comes first and is passed as text, followed by the company.
            Dim CoTerminalTEFStr As String = dsChave(0)
            Dim IdEmpresaStr As String = dsChave(1)


            TerminalTEFBO = TerminalTEFBPOrigem._obter(CoTerminalTEFStr, IdEmpresaStr)

            If TerminalTEFBO IsNot Nothing Then

                TerminalTEFBO.IcSincronizando = True
                TerminalTEFBO.DefinirBDados(LocalBDados)
                TerminalTEFBO._salvar()

            End If


            ' The entry is deleted by IdSincronizacao, not by the key parts, so the exact server
            ' entry that was read is the one removed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TerminalTEF", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TermoLMC record identified by its code alone.
    ''' </summary>
    Private Function _receberTermoLMC(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TermoLMCBO As TermoLMCBO = Nothing
        Try

            Dim TermoLMCBPOrigem As New TermoLMCBP(ServidorBDados, usuarioVO)
            Dim TermoLMCBPDestino As New TermoLMCBP(LocalBDados, usuarioVO)

            TermoLMCBO = New TermoLMCBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' Single-part key holding CoTermoLMC; any further parts in DsChave are ignored.
            Dim CoTermoLMCStr As String = dsChave(0)


            TermoLMCBO = TermoLMCBPOrigem._obter(CoTermoLMCStr)

            If TermoLMCBO IsNot Nothing Then

                TermoLMCBO.IcSincronizando = True
                TermoLMCBO.DefinirBDados(LocalBDados)
                TermoLMCBO._salvar()

            End If


            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TermoLMC", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


    ''' <summary>
    ''' Receives one TipoApuracaoPisCofins record, identified by its indicator value.
    ''' </summary>
    Private Function _receberTipoApuracaoPisCofins(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Dim TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO = Nothing
        Try

            Dim TipoApuracaoPisCofinsBPOrigem As New TipoApuracaoPisCofinsBP(ServidorBDados, usuarioVO)
            Dim TipoApuracaoPisCofinsBPDestino As New TipoApuracaoPisCofinsBP(LocalBDados, usuarioVO)

            TipoApuracaoPisCofinsBO = New TipoApuracaoPisCofinsBO(LocalBDados)

            Dim dsChave As String() = SincronizacaoBO.DsChave.Split(";")
            ' The only part is the IcTipoApuracaoPisCofins value itself, handed to _obter as text.
            Dim IcTipoApuracaoPisCofinsStr As String = dsChave(0)


            TipoApuracaoPisCofinsBO = TipoApuracaoPisCofinsBPOrigem._obter(IcTipoApuracaoPisCofinsStr)

            If TipoApuracaoPisCofinsBO IsNot Nothing Then

                TipoApuracaoPisCofinsBO.IcSincronizando = True
                TipoApuracaoPisCofinsBO.DefinirBDados(LocalBDados)
                TipoApuracaoPisCofinsBO._salvar()

            End If


            ' As in every function here, the server entry is removed only after the local save
            ' returns; a save failure leaves the entry on the server.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception

            RaiseEvent Andamento(QtRegistroProcessado, "Recebendo Local da Tabela TipoApuracaoPisCofins", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)

            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse
            ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
                Throw ex

            Else

                Return False

            End If

        End Try

    End Function


#End Region

End Class
