' Replays deletions recorded in synchronization entries against the server database, with one
' private function per lookup table, all following the same sequence. Each function reads the
' record key from the entry's semicolon-separated DsChave and fetches the record through that
' table's BP, built on ServidorBDados and usuarioVO. It then reloads the record, sets the
' synchronizing flag and deletes it. Only after that step finishes does it call
' _excluirSincronizacaoLocal to drop the entry, so a failed deletion leaves the entry in place.
' Failures are reported through the Andamento event and LogErrosEmTxt, and the Boolean result
' tells the caller whether the entry was handled.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports Newtonsoft.Json
Imports FusionClass.Protocol
Imports System.Net.Http.Headers
Imports BriviLio.Valor.ConciliacaoBancaria
Imports BriviLio.Valor.Arquivo
Imports DFe.Classes.Flags
Imports BriviLio.Valor.Stone
Imports System.Net.Mail
Imports BriviLio.Valor.DFe
Imports BriviLio.Valor.Integracao.BoletoBancario
Imports BriviLio.ValorNFSe.NotaFiscalServico
Imports BriviLio.CIOT.Integracao
Imports BriviLio.PAMCARY.Integracao
Imports BriviLio.Valor.LuftCargoTrack.Modelo
Imports BriviLio.Valor.LuftCargoTrack
Imports DFe.Utils
Imports BriviLio.Valor.DFe.Servicos
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.PagIntegracao
Partial Public Class AtualizacaoBP


    ''' <summary>
    ''' Deletes on the server the TipoLanCCBancaria record named by a synchronization entry.
    ''' QtTotalDeRegistro and QtRegistroProcessado are used only to fill the progress event when
    ''' something fails. Returns True when the entry was handled, including when the record is not
    ''' found on the server, and False when any step threw.
    ''' </summary>
    Private Function _excluirTipoLanCCBancariaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoLanCCBancariaCodigo As String

            Dim TipoLanCCBancariaBP As New TipoLanCCBancariaBP(ServidorBDados, usuarioVO)
            Dim TipoLanCCBancariaBO As New TipoLanCCBancariaBO(TipoLanCCBancariaBP.BDados)
            ' DsChave carries the key fields separated by semicolons. This table reads only the
            ' first field, so both "7" and "7;x" yield code "7", and any extra fields are ignored.
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoLanCCBancariaCodigo = Campo(0)

            ' The lookup result replaces the instance created just above. When it is Nothing the
            ' delete is skipped, but the entry is still removed below, so a record already gone
            ' from the server counts as done.
            TipoLanCCBancariaBO = TipoLanCCBancariaBP._obter(TipoLanCCBancariaCodigo)
            If TipoLanCCBancariaBO IsNot Nothing Then
                ' Rebinds the fetched object to the BP's BDados, so _consultar and _excluir work
                ' on the same database handle that _obter used.
                TipoLanCCBancariaBO.DefinirBDados(TipoLanCCBancariaBP.BDados)
                TipoLanCCBancariaBO._consultar()
                ' The synchronizing flag is set after _consultar has loaded the record and right
                ' before _excluir, so the delete is the call that runs with it on.
                TipoLanCCBancariaBO.IcSincronizando = True
                TipoLanCCBancariaBO._excluir()
            End If

            ' Reached only if nothing above threw. An exception jumps straight to Catch, so the
            ' entry is not removed when the server delete fails.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Passes the current position and the total through the event, so listeners can place
            ' the error within the run. The table name in the text identifies which handler
            ' failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoLanCCBancaria", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is not rethrown. False is the only signal the caller gets that this
            ' entry was left unprocessed.
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Same sequence for TipoLancamentoFluxoCaixa, but the key has two parts, because this table's
    ''' records are looked up per company branch.
    ''' </summary>
    Private Function _excluirTipoLancamentoFluxoCaixaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoLancamentoFluxoCaixaCodigo As String
            Dim EmpresaFilialCodigo As String

            Dim TipoLancamentoFluxoCaixaBP As New TipoLancamentoFluxoCaixaBP(ServidorBDados, usuarioVO)
            Dim TipoLancamentoFluxoCaixaBO As New TipoLancamentoFluxoCaixaBO(TipoLancamentoFluxoCaixaBP.BDados)
            ' Code comes first and branch second: DsChave "5;2" gives code "5" and
            ' EmpresaFilialCodigo "2". A key with no semicolon makes Campo(1) out of range, so the
            ' exception is caught below and the entry is kept.
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoLancamentoFluxoCaixaCodigo = Campo(0)
            EmpresaFilialCodigo = Campo(1)

            ' _obter receives both fields, so the same code under another branch is a different
            ' record and is not touched.
            TipoLancamentoFluxoCaixaBO = TipoLancamentoFluxoCaixaBP._obter(TipoLancamentoFluxoCaixaCodigo, EmpresaFilialCodigo)
            If TipoLancamentoFluxoCaixaBO IsNot Nothing Then
                TipoLancamentoFluxoCaixaBO.DefinirBDados(TipoLancamentoFluxoCaixaBP.BDados)
                TipoLancamentoFluxoCaixaBO._consultar()
                ' Set between the reload and the delete, as in the other handlers.
                TipoLancamentoFluxoCaixaBO.IcSincronizando = True
                TipoLancamentoFluxoCaixaBO._excluir()
            End If

            ' Removing the entry here, after the server delete, keeps the two in step. If the
            ' order were reversed, a failed delete would lose the pending entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoLancamentoFluxoCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoKardex record named by the entry's first key field, then drops the entry. It
    ''' returns False and keeps the entry if any step throws.
    ''' </summary>
    Private Function _excluirTipoKardexServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoKardexCodigo As String

            Dim TipoKardexBP As New TipoKardexBP(ServidorBDados, usuarioVO)
            Dim TipoKardexBO As New TipoKardexBO(TipoKardexBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoKardexCodigo = Campo(0)

            ' A missing record is not an error here; control falls through to removing the entry.
            TipoKardexBO = TipoKardexBP._obter(TipoKardexCodigo)
            If TipoKardexBO IsNot Nothing Then
                TipoKardexBO.DefinirBDados(TipoKardexBP.BDados)
                TipoKardexBO._consultar()
                TipoKardexBO.IcSincronizando = True
                TipoKardexBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The table label in the event text is the only thing that tells this failure apart
            ' from the other handlers' failures.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoKardex", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoIntegracao record keyed by the first DsChave field, using the same lookup,
    ''' reload, flag and delete sequence.
    ''' </summary>
    Private Function _excluirTipoIntegracaoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoIntegracaoCodigo As String

            Dim TipoIntegracaoBP As New TipoIntegracaoBP(ServidorBDados, usuarioVO)
            Dim TipoIntegracaoBO As New TipoIntegracaoBO(TipoIntegracaoBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoIntegracaoCodigo = Campo(0)

            TipoIntegracaoBO = TipoIntegracaoBP._obter(TipoIntegracaoCodigo)
            If TipoIntegracaoBO IsNot Nothing Then
                ' Without this rebind, the returned object would not be tied to
                ' TipoIntegracaoBP.BDados for the calls that follow.
                TipoIntegracaoBO.DefinirBDados(TipoIntegracaoBP.BDados)
                TipoIntegracaoBO._consultar()
                TipoIntegracaoBO.IcSincronizando = True
                TipoIntegracaoBO._excluir()
            End If

            ' Runs whether or not the record existed, so a repeated entry for an already deleted
            ' record is simply cleared.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoImposto record named by the entry's single key field, then clears the entry.
    ''' Errors go to the event and the text log, and the function returns False.
    ''' </summary>
    Private Function _excluirTipoImpostoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoImpostoCodigo As String

            Dim TipoImpostoBP As New TipoImpostoBP(ServidorBDados, usuarioVO)
            Dim TipoImpostoBO As New TipoImpostoBO(TipoImpostoBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            ' Only Campo(0) is used; an entry such as "3;9" deletes code "3".
            TipoImpostoCodigo = Campo(0)

            TipoImpostoBO = TipoImpostoBP._obter(TipoImpostoCodigo)
            If TipoImpostoBO IsNot Nothing Then
                TipoImpostoBO.DefinirBDados(TipoImpostoBP.BDados)
                ' Reloads the record before the delete, so _excluir acts on current data rather
                ' than on what _obter returned alone.
                TipoImpostoBO._consultar()
                TipoImpostoBO.IcSincronizando = True
                TipoImpostoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoImposto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Logged under the "Sincronizacao" label, together with the exception object, in
            ' addition to the event.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the TipoImportacaoVendaECF record keyed by the first DsChave field. The True or
    ''' False result follows the same rules as the other handlers.
    ''' </summary>
    Private Function _excluirTipoImportacaoVendaECFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoImportacaoVendaECFCodigo As String

            Dim TipoImportacaoVendaECFBP As New TipoImportacaoVendaECFBP(ServidorBDados, usuarioVO)
            Dim TipoImportacaoVendaECFBO As New TipoImportacaoVendaECFBO(TipoImportacaoVendaECFBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoImportacaoVendaECFCodigo = Campo(0)

            ' Looks the record up through the BP bound to ServidorBDados, so the deletion runs on
            ' the server copy.
            TipoImportacaoVendaECFBO = TipoImportacaoVendaECFBP._obter(TipoImportacaoVendaECFCodigo)
            If TipoImportacaoVendaECFBO IsNot Nothing Then
                TipoImportacaoVendaECFBO.DefinirBDados(TipoImportacaoVendaECFBP.BDados)
                TipoImportacaoVendaECFBO._consultar()
                TipoImportacaoVendaECFBO.IcSincronizando = True
                TipoImportacaoVendaECFBO._excluir()
            End If

            ' Reached only on success; on error the entry stays and the function returns False
            ' from Catch.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoImportacaoVendaECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoDocumentoECF record named by the entry's first key field, then removes the
    ''' entry.
    ''' </summary>
    Private Function _excluirTipoDocumentoECFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoDocumentoECFCodigo As String

            Dim TipoDocumentoECFBP As New TipoDocumentoECFBP(ServidorBDados, usuarioVO)
            Dim TipoDocumentoECFBO As New TipoDocumentoECFBO(TipoDocumentoECFBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoDocumentoECFCodigo = Campo(0)

            TipoDocumentoECFBO = TipoDocumentoECFBP._obter(TipoDocumentoECFCodigo)
            ' When no record is returned, the next four calls are skipped and processing goes
            ' straight to clearing the entry.
            If TipoDocumentoECFBO IsNot Nothing Then
                TipoDocumentoECFBO.DefinirBDados(TipoDocumentoECFBP.BDados)
                TipoDocumentoECFBO._consultar()
                TipoDocumentoECFBO.IcSincronizando = True
                TipoDocumentoECFBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' QtRegistroProcessado is sent as given; this function does not advance it, so the
            ' count is left to the caller.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoDocumentoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoDocumentoDespesa record for the single code in DsChave, then clears the
    ''' entry.
    ''' </summary>
    Private Function _excluirTipoDocumentoDespesaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoDocumentoDespesaCodigo As String

            Dim TipoDocumentoDespesaBP As New TipoDocumentoDespesaBP(ServidorBDados, usuarioVO)
            Dim TipoDocumentoDespesaBO As New TipoDocumentoDespesaBO(TipoDocumentoDespesaBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoDocumentoDespesaCodigo = Campo(0)

            TipoDocumentoDespesaBO = TipoDocumentoDespesaBP._obter(TipoDocumentoDespesaCodigo)
            If TipoDocumentoDespesaBO IsNot Nothing Then
                TipoDocumentoDespesaBO.DefinirBDados(TipoDocumentoDespesaBP.BDados)
                TipoDocumentoDespesaBO._consultar()
                ' The flag must be on before _excluir runs; setting it afterwards would leave the
                ' delete without it.
                TipoDocumentoDespesaBO.IcSincronizando = True
                TipoDocumentoDespesaBO._excluir()
            End If

            ' Clearing the entry last keeps a failed server delete from being lost.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoDocumentoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoDivergenciaCaixa record keyed by the first DsChave field, following the same
    ''' sequence as the other single-key tables.
    ''' </summary>
    Private Function _excluirTipoDivergenciaCaixaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoDivergenciaCaixaCodigo As String

            Dim TipoDivergenciaCaixaBP As New TipoDivergenciaCaixaBP(ServidorBDados, usuarioVO)
            Dim TipoDivergenciaCaixaBO As New TipoDivergenciaCaixaBO(TipoDivergenciaCaixaBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoDivergenciaCaixaCodigo = Campo(0)

            ' The object built on the line above is overwritten here, and only _obter's result is
            ' used from this point on.
            TipoDivergenciaCaixaBO = TipoDivergenciaCaixaBP._obter(TipoDivergenciaCaixaCodigo)
            If TipoDivergenciaCaixaBO IsNot Nothing Then
                TipoDivergenciaCaixaBO.DefinirBDados(TipoDivergenciaCaixaBP.BDados)
                TipoDivergenciaCaixaBO._consultar()
                TipoDivergenciaCaixaBO.IcSincronizando = True
                TipoDivergenciaCaixaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Reports the error with this table's name, logs it to the text file, and returns
            ' False without removing the entry.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoDivergenciaCaixa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoDespesa record named by the entry's first key field and then removes the
    ''' entry. It returns True on success and False on any exception.
    ''' </summary>
    Private Function _excluirTipoDespesaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoDespesaCodigo As String

            Dim TipoDespesaBP As New TipoDespesaBP(ServidorBDados, usuarioVO)
            Dim TipoDespesaBO As New TipoDespesaBO(TipoDespesaBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoDespesaCodigo = Campo(0)

            TipoDespesaBO = TipoDespesaBP._obter(TipoDespesaCodigo)
            If TipoDespesaBO IsNot Nothing Then
                TipoDespesaBO.DefinirBDados(TipoDespesaBP.BDados)
                TipoDespesaBO._consultar()
                ' Flag set between the reload and the delete, as in every handler here.
                TipoDespesaBO.IcSincronizando = True
                TipoDespesaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoDespesa", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes a TipoCtrc record, whose key is a code plus a company branch read from the first two
    ''' DsChave fields.
    ''' </summary>
    Private Function _excluirTipoCtrcServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoCtrcCodigo As String
            Dim EmpresaFilialCodigo As String

            Dim TipoCTRCBP As New TipoCtrcBP(ServidorBDados, usuarioVO)
            Dim TipoCTRCBO As New TipoCtrcBO(TipoCTRCBP.BDados)
            ' With DsChave "10;1", code "10" of branch "1" is deleted. A one-field key throws on
            ' Campo(1), and the entry is kept.
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoCtrcCodigo = Campo(0)
            EmpresaFilialCodigo = Campo(1)

            TipoCTRCBO = TipoCTRCBP._obter(TipoCtrcCodigo, EmpresaFilialCodigo)
            If TipoCTRCBO IsNot Nothing Then
                TipoCTRCBO.DefinirBDados(TipoCTRCBP.BDados)
                TipoCTRCBO._consultar()
                TipoCTRCBO.IcSincronizando = True
                TipoCTRCBO._excluir()
            End If

            ' Cleared after the server delete, and also when no record matched both fields.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCtrc", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes a TipoCTe record, keyed like TipoCtrc by code and branch taken from the first two
    ''' DsChave fields.
    ''' </summary>
    Private Function _excluirTipoCTeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoCteCodigo As String
            Dim EmpresaFilialCodigo As String

            Dim TipoCTeBP As New TipoCTeBP(ServidorBDados, usuarioVO)
            Dim TipoCTeBO As New TipoCTeBO(TipoCTeBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoCteCodigo = Campo(0)
            EmpresaFilialCodigo = Campo(1)

            ' Both parts go to _obter; a record with this code under a different branch is left
            ' alone.
            TipoCTeBO = TipoCTeBP._obter(TipoCteCodigo, EmpresaFilialCodigo)
            If TipoCTeBO IsNot Nothing Then
                TipoCTeBO.DefinirBDados(TipoCTeBP.BDados)
                TipoCTeBO._consultar()
                TipoCTeBO.IcSincronizando = True
                TipoCTeBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Uses the same progress and log reporting as the other handlers, labelled with this
            ' table's name.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCTe", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoCorrecaoNotaSaida record for the single code in DsChave, then clears the
    ''' entry.
    ''' </summary>
    Private Function _excluirTipoCorrecaoNotaSaidaServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoCorrecaoNotaSaidaCodigo As String

            Dim TipoCorrecaoNotaSaidaBP As New TipoCorrecaoNotaSaidaBP(ServidorBDados, usuarioVO)
            Dim TipoCorrecaoNotaSaidaBO As New TipoCorrecaoNotaSaidaBO(TipoCorrecaoNotaSaidaBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoCorrecaoNotaSaidaCodigo = Campo(0)

            TipoCorrecaoNotaSaidaBO = TipoCorrecaoNotaSaidaBP._obter(TipoCorrecaoNotaSaidaCodigo)
            If TipoCorrecaoNotaSaidaBO IsNot Nothing Then
                TipoCorrecaoNotaSaidaBO.DefinirBDados(TipoCorrecaoNotaSaidaBP.BDados)
                TipoCorrecaoNotaSaidaBO._consultar()
                ' Raised only after _consultar, right before the delete.
                TipoCorrecaoNotaSaidaBO.IcSincronizando = True
                TipoCorrecaoNotaSaidaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCorrecaoNotaSaida", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoContaAReceber record keyed by the first DsChave field, using the same
    ''' lookup, reload, flag and delete order.
    ''' </summary>
    Private Function _excluirTipoContaAReceberServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoContaAReceberCodigo As String

            Dim TipoContaAReceberBP As New TipoContaAReceberBP(ServidorBDados, usuarioVO)
            Dim TipoContaAReceberBO As New TipoContaAReceberBO(TipoContaAReceberBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoContaAReceberCodigo = Campo(0)

            ' A Nothing result skips the delete but still lets the entry be removed below.
            TipoContaAReceberBO = TipoContaAReceberBP._obter(TipoContaAReceberCodigo)
            If TipoContaAReceberBO IsNot Nothing Then
                TipoContaAReceberBO.DefinirBDados(TipoContaAReceberBP.BDados)
                TipoContaAReceberBO._consultar()
                TipoContaAReceberBO.IcSincronizando = True
                TipoContaAReceberBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoContaAReceber", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deletes the TipoContaAPagar record named by the entry's first key field. On any exception it
    ''' returns False and leaves the entry in place.
    ''' </summary>
    Private Function _excluirTipoContaAPagarServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean

        Try

            Dim Campo() As String
            Dim TipoContaAPagarCodigo As String

            Dim TipoContaAPagarBP As New TipoContaAPagarBP(ServidorBDados, usuarioVO)
            Dim TipoContaAPagarBO As New TipoContaAPagarBO(TipoContaAPagarBP.BDados)
            Campo = SincronizacaoBO.DsChave.Split(";")
            TipoContaAPagarCodigo = Campo(0)

            TipoContaAPagarBO = TipoContaAPagarBP._obter(TipoContaAPagarCodigo)
            If TipoContaAPagarBO IsNot Nothing Then
                TipoContaAPagarBO.DefinirBDados(TipoContaAPagarBP.BDados)
                TipoContaAPagarBO._consultar()
                TipoContaAPagarBO.IcSincronizando = True
                TipoContaAPagarBO._excluir()
            End If

            ' Drops the entry only once the server side has been handled, keeping the two
            ' consistent.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The failure is reported through the event and then logged, and processing of this
            ' entry stops with False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoContaAPagar", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

End Class
