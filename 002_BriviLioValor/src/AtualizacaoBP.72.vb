' Applies server-side deletions to the local database during synchronization, with one method per
' table, all following the same sequence. Each method splits the synchronization entry's DsChave
' on semicolons into positional key parts and asks that table's BP object for the matching record.
' If a record comes back, the method binds it to LocalBDados, consults it, marks it as
' synchronizing and deletes it. Only after those steps does it remove the entry on the server
' through _excluirSincronizacaoServidor and return True. Any exception raises Andamento with the
' error status, writes the text log and returns False.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports Newtonsoft.Json.JsonConvert
Imports BriviLio.Valor.DFe

Partial Public Class AtualizacaoBP

#Region "Eventos"
#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Deletes a TermoLMC record whose key is a single code, the first semicolon-separated part of
    ''' DsChave. For a key such as "15;extra" the code is "15", and anything after the first
    ''' semicolon is ignored.
    ''' </summary>
    Private Function _excluirTermoLMCLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            ' The BP is built with the local database and the current user, and it is the object
            ' that looks the record up by key.
            Dim _TermoLMCBP As New TermoLMCBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TermoLMCBO As New TermoLMCBO(Me.LocalBDados)

            ' Split yields at least one element for any non-null string, so index 0 exists even
            ' when DsChave holds no semicolon. A Nothing DsChave throws here and lands in the
            ' Catch.
            Dim vtermoLMCVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim codigo As String = vtermoLMCVOChave(0)

            ' When _obter returns Nothing, the local delete is skipped. The server entry is still
            ' cleared below, and the method returns True.
            _TermoLMCBO = _TermoLMCBP._obter(codigo)

            If _TermoLMCBO IsNot Nothing Then

                ' The record is bound to LocalBDados before _consultar and _excluir, so both
                ' following calls work against the same local database the BP was built with.
                _TermoLMCBO.DefinirBDados(Me.LocalBDados)

                _TermoLMCBO._consultar()

                ' IcSincronizando is set after _consultar and right before _excluir, so the flag
                ' holds its value when the deletion runs.
                _TermoLMCBO.IcSincronizando = True

                _TermoLMCBO._excluir()

            End If

            ' This call is reached only when every earlier step succeeded. An exception above
            ' skips it, so the server entry remains whenever the local delete failed.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The processed and total counts are used only here, to place the error in the
            ' progress report. The success path raises no Andamento event.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TermoLMC", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a TerminalTEF record keyed by CNPJ id and store id, the first two parts of DsChave.
    ''' A key such as "10;3" gives IdCnpj "10" and IdLoja "3".
    ''' </summary>
    Private Function _excluirTerminalTEFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TerminalTEFBP As New TerminalTEFBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TerminalTEFBO As New TerminalTEFBO(Me.LocalBDados)

            Dim vterminalTEFVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vterminalTEFVOChave(0)
            ' A DsChave with no semicolon leaves only one part, so index 1 throws
            ' IndexOutOfRangeException. The Catch then reports the error and returns False without
            ' touching the server entry.
            Dim IdLoja As String = vterminalTEFVOChave(1)

            _TerminalTEFBO = _TerminalTEFBP._obter(IdCnpj, IdLoja)

            If _TerminalTEFBO IsNot Nothing Then

                _TerminalTEFBO.DefinirBDados(Me.LocalBDados)

                _TerminalTEFBO._consultar()

                _TerminalTEFBO.IcSincronizando = True

                _TerminalTEFBO._excluir()

            End If

            ' If this server call throws after _excluir succeeded, the local record is already
            ' gone, yet the method returns False.
            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TerminalTEF", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the same two-part key as the TEF terminal method, CNPJ id then store id, applied to the
    ''' TerminalDescarga table. Parts beyond the second are ignored.
    ''' </summary>
    Private Function _excluirTerminalDescargaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TerminalDescargaBP As New TerminalDescargaBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TerminalDescargaBO As New TerminalDescargaBO(Me.LocalBDados)

            Dim vterminalDescargaVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vterminalDescargaVOChave(0)
            Dim IdLoja As String = vterminalDescargaVOChave(1)

            ' The key parts are passed as strings in DsChave order, and _obter receives them
            ' unchanged, with no trimming or numeric conversion here.
            _TerminalDescargaBO = _TerminalDescargaBP._obter(IdCnpj, IdLoja)

            If _TerminalDescargaBO IsNot Nothing Then

                _TerminalDescargaBO.DefinirBDados(Me.LocalBDados)

                _TerminalDescargaBO._consultar()

                _TerminalDescargaBO.IcSincronizando = True

                _TerminalDescargaBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            ' The message names the table so a failure in this method can be told apart from the
            ' other deletion methods in the progress report. ex.Message is passed as the detail
            ' text.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TerminalDescarga", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            ' The full exception goes to the text log under "Sincronizacao", in addition to the
            ' message sent with the event.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a TEFHouse record keyed only by the CNPJ id, the first part of DsChave, so a
    ''' one-part key such as "10" is enough here.
    ''' </summary>
    Private Function _excluirTEFHouseLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TEFHouseBP As New TEFHouseBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TEFHouseBO As New TEFHouseBO(Me.LocalBDados)

            Dim vtcbcsteVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vtcbcsteVOChave(0)

            _TEFHouseBO = _TEFHouseBP._obter(IdCnpj)

            If _TEFHouseBO IsNot Nothing Then

                _TEFHouseBO.DefinirBDados(Me.LocalBDados)

                _TEFHouseBO._consultar()

                _TEFHouseBO.IcSincronizando = True

                _TEFHouseBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TEFHouse", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a TecBan record from a three-part key: CNPJ id, store id and number. For "10;3;42"
    ''' the values passed to _obter are "10", "3" and "42". A key with only two parts fails at index
    ''' 2, and the method returns False.
    ''' </summary>
    Private Function _excluirTecBanLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TecBanBP As New TecBanBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TecBanBO As New TecBanBO(Me.LocalBDados)

            Dim vtecBanVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vtecBanVOChave(0)
            Dim IdLoja As String = vtecBanVOChave(1)
            Dim Numero As String = vtecBanVOChave(2)

            _TecBanBO = _TecBanBP._obter(IdCnpj, IdLoja, Numero)

            If _TecBanBO IsNot Nothing Then

                _TecBanBO.DefinirBDados(Me.LocalBDados)

                _TecBanBO._consultar()

                _TecBanBO.IcSincronizando = True

                _TecBanBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TecBan", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses a three-part key as in the TecBan method, but with a record id in last place. idCnpj,
    ''' idLoja and id are read from positions 0, 1 and 2.
    ''' </summary>
    Private Function _excluirTarefaIdentificacaoRFIDAutomacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TarefaIdentificacaoRFIDAutomacaoBP As New TarefaIdentificacaoRFIDAutomacaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TarefaIdentificacaoRFIDAutomacaoBO As New TarefaIdentificacaoRFIDAutomacaoBO(Me.LocalBDados)

            Dim vtarefaIdentificacaoRFIDAutomacaoVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim idCnpj As String = vtarefaIdentificacaoRFIDAutomacaoVOChave(0)
            Dim idLoja As String = vtarefaIdentificacaoRFIDAutomacaoVOChave(1)
            Dim id As String = vtarefaIdentificacaoRFIDAutomacaoVOChave(2)

            _TarefaIdentificacaoRFIDAutomacaoBO = _TarefaIdentificacaoRFIDAutomacaoBP._obter(idCnpj, idLoja, id)

            If _TarefaIdentificacaoRFIDAutomacaoBO IsNot Nothing Then

                _TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(Me.LocalBDados)

                _TarefaIdentificacaoRFIDAutomacaoBO._consultar()

                _TarefaIdentificacaoRFIDAutomacaoBO.IcSincronizando = True

                _TarefaIdentificacaoRFIDAutomacaoBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TarefaIdentificacaoRFIDAutomacao", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a TanqueDesativado record from a three-part key of CNPJ id, store id and id, in that
    ''' order. Fewer than three parts make the method return False and leave the server entry in
    ''' place.
    ''' </summary>
    Private Function _excluirTanqueDesativadoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TanqueDesativadoBP As New TanqueDesativadoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TanqueDesativadoBO As New TanqueDesativadoBO(Me.LocalBDados)

            Dim vtanqueDesativadoVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim idCnpj As String = vtanqueDesativadoVOChave(0)
            Dim idLoja As String = vtanqueDesativadoVOChave(1)
            Dim id As String = vtanqueDesativadoVOChave(2)

            _TanqueDesativadoBO = _TanqueDesativadoBP._obter(idCnpj, idLoja, id)

            If _TanqueDesativadoBO IsNot Nothing Then

                _TanqueDesativadoBO.DefinirBDados(Me.LocalBDados)

                _TanqueDesativadoBO._consultar()

                _TanqueDesativadoBO.IcSincronizando = True

                _TanqueDesativadoBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TanqueDesativado", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a Tanque record keyed by CNPJ id and id, with no store part. For "10;5" the record
    ''' with id "5" under CNPJ "10" is looked up.
    ''' </summary>
    Private Function _excluirTanqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TanqueBP As New TanqueBP(Me.LocalBDados, Me.usuarioVO)
            Dim _TanqueBO As New TanqueBO(Me.LocalBDados)

            Dim vtanqueVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vtanqueVOChave(0)
            Dim Id As String = vtanqueVOChave(1)

            _TanqueBO = _TanqueBP._obter(IdCnpj, Id)

            If _TanqueBO IsNot Nothing Then

                _TanqueBO.DefinirBDados(Me.LocalBDados)

                _TanqueBO._consultar()

                _TanqueBO.IcSincronizando = True

                _TanqueBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Tanque", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Here the first key part is the store id, not a CNPJ id: for "3;8" IdLoja is "3" and Id is
    ''' "8". Swapping the order in DsChave would look up a different record rather than fail.
    ''' </summary>
    Private Function _excluirSubGrupoContaDRELocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _SubGrupoContaDREBP As New SubGrupoContaDREBP(Me.LocalBDados, Me.usuarioVO)
            Dim _SubGrupoContaDREBO As New SubGrupoContaDREBO(Me.LocalBDados)

            Dim vsubGrupoContaDREVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdLoja As String = vsubGrupoContaDREVOChave(0)
            Dim Id As String = vsubGrupoContaDREVOChave(1)

            _SubGrupoContaDREBO = _SubGrupoContaDREBP._obter(IdLoja, Id)

            If _SubGrupoContaDREBO IsNot Nothing Then

                _SubGrupoContaDREBO.DefinirBDados(Me.LocalBDados)

                _SubGrupoContaDREBO._consultar()

                _SubGrupoContaDREBO.IcSincronizando = True

                _SubGrupoContaDREBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SubGrupoContaDRE", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SisTubulacao record keyed by CNPJ id and a pump id taken from the second part of
    ''' DsChave.
    ''' </summary>
    Private Function _excluirSisTubulacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _SisTubulacaoBP As New SisTubulacaoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _SisTubulacaoBO As New SisTubulacaoBO(Me.LocalBDados)

            Dim vsisTubulacaoVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vsisTubulacaoVOChave(0)
            Dim BombaId As String = vsisTubulacaoVOChave(1)

            _SisTubulacaoBO = _SisTubulacaoBP._obter(IdCnpj, BombaId)

            If _SisTubulacaoBO IsNot Nothing Then

                _SisTubulacaoBO.DefinirBDados(Me.LocalBDados)

                _SisTubulacaoBO._consultar()

                _SisTubulacaoBO.IcSincronizando = True

                _SisTubulacaoBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SisTubulacao", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Takes the store id first and then the id, the same layout as the SubGrupoContaDRE key. A
    ''' missing second part makes the method return False.
    ''' </summary>
    Private Function _excluirServicoTransporteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _ServicoTransporteBP As New ServicoTransporteBP(Me.LocalBDados, Me.usuarioVO)
            Dim _ServicoTransporteBO As New ServicoTransporteBO(Me.LocalBDados)

            Dim vservicoTransporteVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdLoja As String = vservicoTransporteVOChave(0)
            Dim Id As String = vservicoTransporteVOChave(1)

            _ServicoTransporteBO = _ServicoTransporteBP._obter(IdLoja, Id)

            If _ServicoTransporteBO IsNot Nothing Then

                _ServicoTransporteBO.DefinirBDados(Me.LocalBDados)

                _ServicoTransporteBO._consultar()

                _ServicoTransporteBO.IcSincronizando = True

                _ServicoTransporteBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ServicoTransporte", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the longest key in this group, with five parts: CNPJ id, store id, id, coupon id and
    ''' coupon date. For "10;3;7;99;d" the five strings go to _obter in that order. Any key shorter
    ''' than five parts throws at its first missing index, and the method returns False.
    ''' </summary>
    Private Function _excluirServicoCTeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _ServicoCTeBP As New ServicoCTeBP(Me.LocalBDados, Me.usuarioVO)
            Dim _ServicoCTeBO As New ServicoCTeBO(Me.LocalBDados)

            Dim vservicoCTeVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vservicoCTeVOChave(0)
            Dim IdLoja As String = vservicoCTeVOChave(1)
            Dim Id As String = vservicoCTeVOChave(2)
            Dim IdCupom As String = vservicoCTeVOChave(3)
            ' The date part stays text and is handed to _obter without any parsing here.
            Dim dataIdCupom As String = vservicoCTeVOChave(4)

            _ServicoCTeBO = _ServicoCTeBP._obter(IdCnpj, IdLoja, Id, IdCupom, dataIdCupom)

            If _ServicoCTeBO IsNot Nothing Then

                _ServicoCTeBO.DefinirBDados(Me.LocalBDados)

                _ServicoCTeBO._consultar()

                _ServicoCTeBO.IcSincronizando = True

                _ServicoCTeBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ServicoCTe", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SerieNF record keyed by store id and series, so "3;1" targets series "1" of store
    ''' "3".
    ''' </summary>
    Private Function _excluirSerieNFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _SerieNFBP As New SerieNFBP(Me.LocalBDados, Me.usuarioVO)
            Dim _SerieNFBO As New SerieNFBO(Me.LocalBDados)

            Dim vserieNFVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdLoja As String = vserieNFVOChave(0)
            Dim Serie As String = vserieNFVOChave(1)

            _SerieNFBO = _SerieNFBP._obter(IdLoja, Serie)

            If _SerieNFBO IsNot Nothing Then

                _SerieNFBO.DefinirBDados(Me.LocalBDados)

                _SerieNFBO._consultar()

                _SerieNFBO.IcSincronizando = True

                _SerieNFBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SerieNF", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SaqueConBan record keyed by CNPJ id and id. Its result follows the same rule as
    ''' the other methods: True after the server entry is cleared, False after any exception.
    ''' </summary>
    Private Function _excluirSaqueConBanLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _SaqueConBanBP As New SaqueConBanBP(Me.LocalBDados, Me.usuarioVO)
            Dim _SaqueConBanBO As New SaqueConBanBO(Me.LocalBDados)

            Dim vsaqueConBanVOChave() As String = SincronizacaoBO.DsChave.Split(";")


            Dim IdCnpj As String = vsaqueConBanVOChave(0)
            Dim Id As String = vsaqueConBanVOChave(1)

            _SaqueConBanBO = _SaqueConBanBP._obter(IdCnpj, Id)

            If _SaqueConBanBO IsNot Nothing Then

                _SaqueConBanBO.DefinirBDados(Me.LocalBDados)

                _SaqueConBanBO._consultar()

                _SaqueConBanBO.IcSincronizando = True

                _SaqueConBanBO._excluir()

            End If

            Me._excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela SaqueConBan", ex.Message, Enumerador.AndamentoProcessamento.erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region


End Class
