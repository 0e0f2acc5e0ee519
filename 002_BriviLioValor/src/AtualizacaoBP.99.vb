' Deletes records on the server database that local synchronization entries mark for removal, with
' one private function per table, and then clears the matching local synchronization entry. Each
' function takes a SincronizacaoBO whose DsChave holds the record's key fields joined by
' semicolons and reads those fields by position. It asks the table's BP for the object through
' _obter; if one comes back, it binds it to the BP's database object, loads it with _consultar,
' sets IcSincronizando and calls _excluir. The class fields ServidorBDados and usuarioVO feed
' every BP, while the Andamento event and LogErrosEmTxt report failures. Each function returns
' True once the local entry is cleared and False on any exception.
#Region "Imports"

Imports System.Data.OleDb
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.BO
Imports System.Data.SqlClient
Imports System.Math
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comum.CAF
Imports BriviLio.Valor.Comum.CAF.Enumerador
Imports BriviLio.ValorNFe
Imports DFe.Classes.Flags
Imports BriviLio.Valor.DFe.Contratos.DTO
Imports BriviLio.Valor.Comum.Constantes
Imports BriviLio.Valor.Comum.LogErrosEmTxt

#End Region

Partial Public Class AtualizacaoBP

    'Definir uma chamada de evento para ser tratado por quem usar esta classe

#Region "Exclusão de Registros do Servidor no Desktop"

    ''' <summary>
    ''' Deletes a ServicoTransporte record keyed by store of origin and PDV. QtTotalDeRegistro and
    ''' QtRegistroProcessado are only passed on to the Andamento event when something fails. The
    ''' function also returns True when the server has no such record, because the not-found case
    ''' still clears the local entry.
    ''' </summary>
    Private Function _excluirServicoTransporteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            ' The BP is built from the class fields ServidorBDados and usuarioVO, so every
            ' function here shares the same database object and user when it builds its BP.
            Dim ServicoTransporteBP As New ServicoTransporteBP(ServidorBDados, usuarioVO)
            ' This instance is replaced by whatever _obter returns below, so only the reference
            ' from _obter reaches DefinirBDados and _excluir.
            Dim ServicoTransporteBO As New ServicoTransporteBO(ServicoTransporteBP.BDados)

            ' DsChave is positional: "3;12" splits into {"3","12"}, giving cdlojaOrigem "3" and
            ' cdPDV "12". Extra fields are ignored. A key with no semicolon makes
            ' CodigoSeparado(1) throw IndexOutOfRangeException, and a Nothing DsChave throws on
            ' Split; the Catch turns both into a False result.
            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim cdPDV As String = CodigoSeparado(1)

            ' The key values stay strings all the way into _obter. A Nothing result skips the
            ' delete but still falls through to clearing the local entry.
            ServicoTransporteBO = ServicoTransporteBP._obter(cdlojaOrigem, cdPDV)
            If ServicoTransporteBO IsNot Nothing Then
                ' Rebinds the returned object to the BP's database object, so the _consultar and
                ' _excluir calls that follow run against it.
                ServicoTransporteBO.DefinirBDados(ServicoTransporteBP.BDados)
                ' The load comes before the flag and the delete. The sequence DefinirBDados,
                ' _consultar, IcSincronizando, _excluir is the same in every function of this
                ' region.
                ServicoTransporteBO._consultar()
                ' Setting the flag before _excluir makes the delete call see the object already
                ' marked as synchronizing; setting it afterwards would have no effect on that
                ' call.
                ServicoTransporteBO.IcSincronizando = True

                ServicoTransporteBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            ' Reached only when the delete (or the not-found case) and _excluirSincronizacaoLocal
            ' both finish without an exception. If _excluirSincronizacaoLocal throws, the server
            ' record may already be gone while the function still returns False.
            Return True
        Catch ex As Exception
            ' Any failure raises Andamento with the exception message and
            ' AndamentoProcessamento.Completado, whether it comes from a short key, the lookup,
            ' the load or the delete. The local synchronization entry is not removed in that case.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ServicoTransporte", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            ' Logs the whole exception object under "Sincronizacao", so the stack trace is kept as
            ' well as the message sent through Andamento.
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ServicoCTe record. It needs five key fields in this order: store of origin, PDV,
    ''' electronic fiscal document code, nuCTRC and antt. It returns True after clearing the local
    ''' entry, even when no server record matched.
    ''' </summary>
    Private Function _excluirServicoCTeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ServicoCTeBP As New ServicoCTeBP(ServidorBDados, usuarioVO)
            Dim ServicoCTeBO As New ServicoCTeBO(ServicoCTeBP.BDados)

            ' A key such as "1;4;9;100;XYZ" yields all five values. If a key has only four fields,
            ' the read of CodigoSeparado(4) throws and the function returns False with the entry
            ' kept.
            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim cdPDV As String = CodigoSeparado(1)
            Dim cdDocumentoFiscalEletronico As String = CodigoSeparado(2)
            Dim nuCTRC As String = CodigoSeparado(3)
            Dim antt As String = CodigoSeparado(4)
            ' The five strings go to _obter in the same order as they appear in DsChave, so
            ' swapping fields in the key would look up a different record.
            ServicoCTeBO = ServicoCTeBP._obter(cdlojaOrigem, cdPDV _
                                               , cdDocumentoFiscalEletronico, nuCTRC, antt)
            If ServicoCTeBO IsNot Nothing Then
                ServicoCTeBO.DefinirBDados(ServicoCTeBP.BDados)
                ServicoCTeBO._consultar()
                ServicoCTeBO.IcSincronizando = True

                ServicoCTeBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ServicoCTe", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SerieNF record keyed by store of origin and series code. For example, "2;1" gives
    ''' cdlojaOrigem "2" and cdSerieNf "1".
    ''' </summary>
    Private Function _excluirSerieNFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim SerieNFBP As New SerieNFBP(ServidorBDados, usuarioVO)
            Dim SerieNFBO As New SerieNFBO(SerieNFBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim cdSerieNf As String = CodigoSeparado(1)

            ' Both values are passed as text; any conversion to the column types happens inside
            ' _obter.
            SerieNFBO = SerieNFBP._obter(cdlojaOrigem, cdSerieNf)
            If SerieNFBO IsNot Nothing Then
                SerieNFBO.DefinirBDados(SerieNFBP.BDados)
                SerieNFBO._consultar()
                SerieNFBO.IcSincronizando = True

                SerieNFBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SerieNF", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SaqueConBan record keyed by store of origin and nuSaque, following the same
    ''' lookup, load, flag and delete sequence as the other functions here.
    ''' </summary>
    Private Function _excluirSaqueConBanServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim SaqueConBanBP As New SaqueConBanBP(ServidorBDados, usuarioVO)
            Dim SaqueConBanBO As New SaqueConBanBO(SaqueConBanBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim nuSaque As String = CodigoSeparado(1)

            ' When _obter returns Nothing, the local entry is still cleared and the function
            ' returns True.
            SaqueConBanBO = SaqueConBanBP._obter(cdlojaOrigem, nuSaque)
            If SaqueConBanBO IsNot Nothing Then
                SaqueConBanBO.DefinirBDados(SaqueConBanBP.BDados)
                SaqueConBanBO._consultar()
                SaqueConBanBO.IcSincronizando = True

                SaqueConBanBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SaqueConBan", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SangriaNaoRegistrada record. Its two-field key (store of origin, nuSangria) has
    ''' the same layout as the Sangria key, but it goes through SangriaNaoRegistradaBP, so the same
    ''' key text addresses a different table here.
    ''' </summary>
    Private Function _excluirSangriaNaoRegistradaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim SangriaNaoRegistradaBP As New SangriaNaoRegistradaBP(ServidorBDados, usuarioVO)
            Dim SangriaNaoRegistradaBO As New SangriaNaoRegistradaBO(SangriaNaoRegistradaBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim nuSangria As String = CodigoSeparado(1)

            ' A key such as "5;30" looks up store "5", entry "30" in this table only.
            SangriaNaoRegistradaBO = SangriaNaoRegistradaBP._obter(cdlojaOrigem, nuSangria)
            If SangriaNaoRegistradaBO IsNot Nothing Then
                SangriaNaoRegistradaBO.DefinirBDados(SangriaNaoRegistradaBP.BDados)
                SangriaNaoRegistradaBO._consultar()
                SangriaNaoRegistradaBO.IcSincronizando = True

                SangriaNaoRegistradaBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SangriaNaoRegistrada", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a Sangria record keyed by store of origin and nuSangria. Only the first two
    ''' semicolon fields of DsChave are read.
    ''' </summary>
    Private Function _excluirSangriaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim SangriaBP As New SangriaBP(ServidorBDados, usuarioVO)
            Dim SangriaBO As New SangriaBO(SangriaBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim nuSangria As String = CodigoSeparado(1)

            ' The lookup goes through SangriaBP, not SangriaNaoRegistradaBP, even though both
            ' functions split the key the same way.
            SangriaBO = SangriaBP._obter(cdlojaOrigem, nuSangria)
            If SangriaBO IsNot Nothing Then
                SangriaBO.DefinirBDados(SangriaBP.BDados)
                SangriaBO._consultar()
                SangriaBO.IcSincronizando = True

                SangriaBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Sangria", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SaldoDiarioContaGerencial record keyed by store of origin, plan code and
    ''' registration date. It needs at least three semicolon fields.
    ''' </summary>
    Private Function _excluirSaldoDiarioContaGerencialServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim SaldoDiarioContaGerencialBP As New SaldoDiarioContaGerencialBP(ServidorBDados, usuarioVO)
            Dim SaldoDiarioContaGerencialBO As New SaldoDiarioContaGerencialBO(SaldoDiarioContaGerencialBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdlojaOrigem As String = CodigoSeparado(0)
            Dim cdPlano As String = CodigoSeparado(1)
            ' The date is kept exactly as the text stored in DsChave and is not parsed here, so
            ' its format must match what _obter expects.
            Dim dtRegistro As String = CodigoSeparado(2)

            SaldoDiarioContaGerencialBO = SaldoDiarioContaGerencialBP._obter(cdlojaOrigem, cdPlano, dtRegistro)
            If SaldoDiarioContaGerencialBO IsNot Nothing Then
                SaldoDiarioContaGerencialBO.DefinirBDados(SaldoDiarioContaGerencialBP.BDados)
                SaldoDiarioContaGerencialBO._consultar()
                SaldoDiarioContaGerencialBO.IcSincronizando = True

                SaldoDiarioContaGerencialBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SaldoDiarioContaGerencial", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ResumoEletronicoCartaoEDI record. The first key field is the card payment store
    ''' code rather than a store of origin, and the second is the summary number.
    ''' </summary>
    Private Function _excluirResumoEletronicoCartaoEDIServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ResumoEletronicoCartaoEDIBP As New ResumoEletronicoCartaoEDIBP(ServidorBDados, usuarioVO)
            Dim ResumoEletronicoCartaoEDIBO As New ResumoEletronicoCartaoEDIBO(ResumoEletronicoCartaoEDIBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdLojaPagamentoCartaoEDI As String = CodigoSeparado(0)
            Dim nuResumo As String = CodigoSeparado(1)

            ' For example, "7;123" looks up store "7", summary "123".
            ResumoEletronicoCartaoEDIBO = ResumoEletronicoCartaoEDIBP._obter(cdLojaPagamentoCartaoEDI, nuResumo)
            If ResumoEletronicoCartaoEDIBO IsNot Nothing Then
                ResumoEletronicoCartaoEDIBO.DefinirBDados(ResumoEletronicoCartaoEDIBP.BDados)
                ResumoEletronicoCartaoEDIBO._consultar()
                ResumoEletronicoCartaoEDIBO.IcSincronizando = True

                ResumoEletronicoCartaoEDIBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ResumoEletronicoCartaoEDI", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RestricaoDeVenda record keyed by store, PDV and restriction sequence. For example,
    ''' "1;3;2" gives cdLojaRestricao "1", nuPDVRestricao "3" and seqRestricao "2".
    ''' </summary>
    Private Function _excluirRestricaoDeVendaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RestricaoDeVendaBP As New RestricaoDeVendaBP(ServidorBDados, usuarioVO)
            Dim RestricaoDeVendaBO As New RestricaoDeVendaBO(RestricaoDeVendaBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdLojaRestricao As String = CodigoSeparado(0)
            Dim nuPDVRestricao As String = CodigoSeparado(1)
            Dim seqRestricao As String = CodigoSeparado(2)

            ' All three values must be present; a missing third field throws before _obter is
            ' called.
            RestricaoDeVendaBO = RestricaoDeVendaBP._obter(cdLojaRestricao, nuPDVRestricao, seqRestricao)
            If RestricaoDeVendaBO IsNot Nothing Then
                RestricaoDeVendaBO.DefinirBDados(RestricaoDeVendaBP.BDados)
                RestricaoDeVendaBO._consultar()
                RestricaoDeVendaBO.IcSincronizando = True

                RestricaoDeVendaBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RestricaoDeVenda", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a RespBico record. Its key order differs from the other functions: fuel type comes
    ''' first, then store, nozzle number and the date of the state change.
    ''' </summary>
    Private Function _excluirRespBicoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim RespBicoBP As New RespBicoBP(ServidorBDados, usuarioVO)
            Dim RespBicoBO As New RespBicoBO(RespBicoBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdTipoCombustivel As String = CodigoSeparado(0)
            Dim cdLojaGlp As String = CodigoSeparado(1)
            Dim nuBicoGlp As String = CodigoSeparado(2)
            ' The date field is passed as raw text from the fourth position, with no parsing here.
            Dim dtMudancaEstadoGtiBico As String = CodigoSeparado(3)

            RespBicoBO = RespBicoBP._obter(cdTipoCombustivel, cdLojaGlp, nuBicoGlp, dtMudancaEstadoGtiBico)
            If RespBicoBO IsNot Nothing Then
                RespBicoBO.DefinirBDados(RespBicoBP.BDados)
                RespBicoBO._consultar()
                RespBicoBO.IcSincronizando = True

                RespBicoBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela RespBico", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ResgateProgramaFidelidade record keyed by a single id. A DsChave without
    ''' semicolons is passed whole. With semicolons, only the text before the first one is used, so
    ''' "45;x" gives id "45".
    ''' </summary>
    Private Function _excluirResgateProgramaFidelidadeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ResgateProgramaFidelidadeBP As New ResgateProgramaFidelidadeBP(ServidorBDados, usuarioVO)
            Dim ResgateProgramaFidelidadeBO As New ResgateProgramaFidelidadeBO(ResgateProgramaFidelidadeBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim id As String = CodigoSeparado(0)

            ' _obter takes only the id, unlike the multi-field lookups in the other functions.
            ResgateProgramaFidelidadeBO = ResgateProgramaFidelidadeBP._obter(id)
            If ResgateProgramaFidelidadeBO IsNot Nothing Then
                ResgateProgramaFidelidadeBO.DefinirBDados(ResgateProgramaFidelidadeBP.BDados)
                ResgateProgramaFidelidadeBO._consultar()
                ResgateProgramaFidelidadeBO.IcSincronizando = True

                ResgateProgramaFidelidadeBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ResgateProgramaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ResgateFidelidadeAdministradora record keyed by administrator code and
    ''' registration type code, in that order.
    ''' </summary>
    Private Function _excluirResgateFidelidadeAdministradoraServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            ' The explicit As clause only spells out the type that the other functions infer from
            ' New.
            Dim ResgateFidelidadeAdministradoraBP As ResgateFidelidadeAdministradoraBP = New ResgateFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
            Dim ResgateFidelidadeAdministradoraBO As New ResgateFidelidadeAdministradoraBO(ResgateFidelidadeAdministradoraBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdAdministradora As String = CodigoSeparado(0)
            Dim cdTipoRegistro As String = CodigoSeparado(1)

            ResgateFidelidadeAdministradoraBO = ResgateFidelidadeAdministradoraBP._obter(cdAdministradora, cdTipoRegistro)
            If ResgateFidelidadeAdministradoraBO IsNot Nothing Then
                ResgateFidelidadeAdministradoraBO.DefinirBDados(ResgateFidelidadeAdministradoraBP.BDados)
                ResgateFidelidadeAdministradoraBO._consultar()
                ResgateFidelidadeAdministradoraBO.IcSincronizando = True

                ResgateFidelidadeAdministradoraBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ResgateFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a ResgateDeCheque record keyed by the redemption store and the cheque redemption
    ''' document number.
    ''' </summary>
    Private Function _excluirResgateDeChequeServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer _
                                        , ByVal QtRegistroProcessado As Integer) As Boolean

        Try
            Dim ResgateDeChequeBP As ResgateDeChequeBP = New ResgateDeChequeBP(ServidorBDados, usuarioVO)
            Dim ResgateDeChequeBO As New ResgateDeChequeBO(ResgateDeChequeBP.BDados)

            Dim CodigoSeparado() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim cdLojaResgate As String = CodigoSeparado(0)
            Dim nuDocumentoResgCheque As String = CodigoSeparado(1)

            ' For example, "2;889" looks up store "2", document "889". A missing record still
            ' clears the local entry and returns True.
            ResgateDeChequeBO = ResgateDeChequeBP._obter(cdLojaResgate, nuDocumentoResgCheque)
            If ResgateDeChequeBO IsNot Nothing Then
                ResgateDeChequeBO.DefinirBDados(ResgateDeChequeBP.BDados)
                ResgateDeChequeBO._consultar()
                ResgateDeChequeBO.IcSincronizando = True

                ResgateDeChequeBO._excluir()
            End If
            'Excluido com sucesso
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' As in every function here, the failure message names the table, so the Andamento
            ' handler can tell which deletion failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ResgateDeCheque", ex.Message, Enumerador.AndamentoProcessamento.Completado, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

End Class
