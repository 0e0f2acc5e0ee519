' Applies deletions described by synchronization entries to the local database, with one private
' function per table and fourteen tables in all, each following the same sequence. A function
' splits the entry's DsChave on semicolons into key fields read by position. It asks that table's
' BP for the matching row. If a row comes back, it rebinds the row's BO to the shared LocalBDados,
' reloads it, sets IcSincronizando and deletes it. It then passes the entry's IdSincronizacao to
' _excluirSincronizacaoServidor and returns True; any exception raises Andamento with an error
' status, is written to the text log, and yields False.
Imports System.Transactions
Imports FirebirdSql.Data.FirebirdClient
Imports BriviLio.Valor.Comum
Imports Newtonsoft.Json

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Expects DsChave as IdLocal;CdEmpresa;CdOcorrencia. For example, "3;1;57" gives IdLocal "3",
    ''' CdEmpresa "1" and CdOcorrencia "57". Fields past the third are ignored, and all three stay
    ''' strings when handed to _obter. Returns True once the entry has been handled and False if any
    ''' step threw.
    ''' </summary>
    Private Function _excluirPerdaComunicacaoBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim PerdaComunicacaoBicoBP As New PerdaComunicacaoBicoBP(LocalBDados, usuarioVO)
            ' The result of _obter below replaces this instance, so only the object returned there
            ' is ever deleted.
            Dim PerdaComunicacaoBicoBO As New PerdaComunicacaoBicoBO(LocalBDados)
            ' A key with fewer than three fields makes one of the index reads below throw
            ' IndexOutOfRangeException. Control then goes to the Catch, and the synchronization
            ' entry is left untouched.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)
            Dim CdOcorrencia As String = ArrChave(2)


            PerdaComunicacaoBicoBO = PerdaComunicacaoBicoBP._obter(IdLocal, CdEmpresa, CdOcorrencia)

            ' Nothing means no local row matches the key. The delete is skipped but the entry is
            ' still cleared below, so a row already absent locally counts as handled.
            If PerdaComunicacaoBicoBO IsNot Nothing Then
                ' Rebinding before _consultar makes the reload and the delete both run on
                ' LocalBDados, the same local connection the BP was built with.
                PerdaComunicacaoBicoBO.DefinirBDados(LocalBDados)
                PerdaComunicacaoBicoBO._consultar()
                ' Set after _consultar, so whatever the reload assigns, _excluir runs with the
                ' flag True.
                PerdaComunicacaoBicoBO.IcSincronizando = True

                PerdaComunicacaoBicoBO._excluir()

            End If

            ' Reached only after the local delete succeeded or was skipped; a throw from _excluir
            ' jumps to the Catch first. If this call throws, the local row is already gone but the
            ' function still returns False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The two counters are only forwarded so the progress listener can place this error
            ' within the batch; the label names the table that failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PerdaComunicacaoBico", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key layout is CdMDFe;CdEmpresa;CdUF. For example, "120;1;7" gives CdMDFe "120", CdEmpresa
    ''' "1" and CdUF "7", passed to _obter in that order.
    ''' </summary>
    Private Function _excluirPercursoMDFeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim PercursoMDFeBP As New PercursoMDFeBP(LocalBDados, usuarioVO)
            Dim PercursoMDFeBO As New PercursoMDFeBO(LocalBDados)
            ' Position alone decides what each field means, so the producer of DsChave must keep
            ' this exact order.
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim CdMDFe As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)
            Dim CdUF As String = ArrChave(2)


            PercursoMDFeBO = PercursoMDFeBP._obter(CdMDFe, CdEmpresa, CdUF)

            ' An unmatched key skips the delete but still reaches the entry removal below.
            If PercursoMDFeBO IsNot Nothing Then
                PercursoMDFeBO.DefinirBDados(LocalBDados)
                PercursoMDFeBO._consultar()
                ' The flag must be on before _excluir, which is why it follows the reload rather
                ' than preceding it.
                PercursoMDFeBO.IcSincronizando = True

                PercursoMDFeBO._excluir()

            End If

            ' Removing the entry comes last, so an exception anywhere above leaves it in place.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Errors are reported and logged here instead of propagating, so a caller sees only
            ' the False result.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela PercursoMDFe", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Needs four key fields: CdEmpresa;CdModalidade;CdTEF;NrParcela. With "1;2;5;3", the lookup
    ''' asks for parcel "3" of TEF "5" under modality "2" of company "1". NrParcela stays a string,
    ''' and any conversion is left to _obter.
    ''' </summary>
    Private Function _excluirParcelaFechamentoCartaoBandeiraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParcelaFechamentoCartaoBandeiraBP As New ParcelaFechamentoCartaoBandeiraBP(LocalBDados, usuarioVO)
            Dim ParcelaFechamentoCartaoBandeiraBO As New ParcelaFechamentoCartaoBandeiraBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = ArrChave(0)
            Dim CdModalidade As String = ArrChave(1)
            Dim CdTEF As String = ArrChave(2)
            ' Index 3 is the first read that fails on a three-field key, which sends control to
            ' the Catch.
            Dim NrParcela As String = ArrChave(3)


            ParcelaFechamentoCartaoBandeiraBO = ParcelaFechamentoCartaoBandeiraBP._obter(CdEmpresa, CdModalidade, CdTEF, NrParcela)

            ' Only a found row is reloaded and deleted; a missing one still lets the entry be
            ' cleared.
            If ParcelaFechamentoCartaoBandeiraBO IsNot Nothing Then
                ParcelaFechamentoCartaoBandeiraBO.DefinirBDados(LocalBDados)
                ParcelaFechamentoCartaoBandeiraBO._consultar()
                ParcelaFechamentoCartaoBandeiraBO.IcSincronizando = True

                ParcelaFechamentoCartaoBandeiraBO._excluir()

            End If

            ' Runs only when every step above completed, so a failed local delete never clears its
            ' entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Returns False after reporting, without rethrowing, so the caller decides whether to
            ' continue with the next entry.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParcelaFechamentoCartaoBandeira", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads only the first field, IdLocal. A DsChave without a semicolon, such as "8", is used
    ''' whole, and any later fields are ignored.
    ''' </summary>
    Private Function _excluirParametroTerminalTEFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroTerminalTEFBP As New ParametroTerminalTEFBP(LocalBDados, usuarioVO)
            Dim ParametroTerminalTEFBO As New ParametroTerminalTEFBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)


            ParametroTerminalTEFBO = ParametroTerminalTEFBP._obter(IdLocal)

            ' When _obter finds nothing, the function goes straight to clearing the entry and
            ' returns True.
            If ParametroTerminalTEFBO IsNot Nothing Then
                ParametroTerminalTEFBO.DefinirBDados(LocalBDados)
                ParametroTerminalTEFBO._consultar()
                ' Same order as the other tables: rebind, reload, flag, then delete.
                ParametroTerminalTEFBO.IcSincronizando = True

                ParametroTerminalTEFBO._excluir()

            End If

            ' Also reached when no row was found, so an entry for an already-missing row does not
            ' stay behind.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The label passed here is the only thing that tells this failure apart from the other
            ' tables' failures in the event.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroTerminalTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key is IdLocal;CdEmpresa, for example "4;2". A single-field key fails at index 1 and returns
    ''' False without touching the local row or the entry.
    ''' </summary>
    Private Function _excluirParametroSpedPisCofinsCfopLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroSpedPisCofinsCfopBP As New ParametroSpedPisCofinsCfopBP(LocalBDados, usuarioVO)
            Dim ParametroSpedPisCofinsCfopBO As New ParametroSpedPisCofinsCfopBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)


            ParametroSpedPisCofinsCfopBO = ParametroSpedPisCofinsCfopBP._obter(IdLocal, CdEmpresa)

            ' Nothing skips only the delete; the entry is still removed.
            If ParametroSpedPisCofinsCfopBO IsNot Nothing Then
                ParametroSpedPisCofinsCfopBO.DefinirBDados(LocalBDados)
                ParametroSpedPisCofinsCfopBO._consultar()
                ParametroSpedPisCofinsCfopBO.IcSincronizando = True

                ParametroSpedPisCofinsCfopBO._excluir()

            End If

            ' The entry is cleared after, never before, the local change.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Logged under the same "Sincronizacao" category as every other table here.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroSpedPisCofinsCfop", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Keyed by CdEmpresa alone; _obter returns one BO, and only that row is deleted.
    ''' </summary>
    Private Function _excluirParametroSpedPisCofinsLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroSpedPisCofinsBP As New ParametroSpedPisCofinsBP(LocalBDados, usuarioVO)
            Dim ParametroSpedPisCofinsBO As New ParametroSpedPisCofinsBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = ArrChave(0)


            ParametroSpedPisCofinsBO = ParametroSpedPisCofinsBP._obter(CdEmpresa)

            ' A company without a local row still counts as handled.
            If ParametroSpedPisCofinsBO IsNot Nothing Then
                ParametroSpedPisCofinsBO.DefinirBDados(LocalBDados)
                ParametroSpedPisCofinsBO._consultar()
                ' Flag set between reload and delete, as in every function here.
                ParametroSpedPisCofinsBO.IcSincronizando = True

                ParametroSpedPisCofinsBO._excluir()

            End If

            ' A throw here after a successful delete still leads to False, even though the row is
            ' gone.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroSpedPisCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Uses the same first three fields as _excluirParcelaFechamentoCartaoBandeiraLocal but without
    ''' NrParcela, so "1;2;5" targets one TEF setting. This function does not touch the parcel rows
    ''' keyed under it.
    ''' </summary>
    Private Function _excluirParametroRecebimentoTEFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroRecebimentoTEFBP As New ParametroRecebimentoTEFBP(LocalBDados, usuarioVO)
            Dim ParametroRecebimentoTEFBO As New ParametroRecebimentoTEFBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = ArrChave(0)
            Dim CdModalidade As String = ArrChave(1)
            Dim CdTEF As String = ArrChave(2)


            ParametroRecebimentoTEFBO = ParametroRecebimentoTEFBP._obter(CdEmpresa, CdModalidade, CdTEF)

            ' The reload and delete happen only when the lookup found a row.
            If ParametroRecebimentoTEFBO IsNot Nothing Then
                ParametroRecebimentoTEFBO.DefinirBDados(LocalBDados)
                ParametroRecebimentoTEFBO._consultar()
                ParametroRecebimentoTEFBO.IcSincronizando = True

                ParametroRecebimentoTEFBO._excluir()

            End If

            ' Clearing the entry is the final step; it is reached only if nothing above threw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Any exception, including a malformed key, ends here with status Erro.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroRecebimentoTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key is IdLocal;CdEmpresa, the same layout used by the SPED CFOP and card-sale-control
    ''' functions.
    ''' </summary>
    Private Function _excluirParametroProgramaFidelidadeAdministradoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroProgramaFidelidadeAdministradoraBP As New ParametroProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
            Dim ParametroProgramaFidelidadeAdministradoraBO As New ParametroProgramaFidelidadeAdministradoraBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)


            ParametroProgramaFidelidadeAdministradoraBO = ParametroProgramaFidelidadeAdministradoraBP._obter(IdLocal, CdEmpresa)

            ' Missing rows are tolerated: the entry is cleared and True is returned.
            If ParametroProgramaFidelidadeAdministradoraBO IsNot Nothing Then
                ParametroProgramaFidelidadeAdministradoraBO.DefinirBDados(LocalBDados)
                ParametroProgramaFidelidadeAdministradoraBO._consultar()
                ParametroProgramaFidelidadeAdministradoraBO.IcSincronizando = True

                ParametroProgramaFidelidadeAdministradoraBO._excluir()

            End If

            ' Reached only after a successful or skipped delete.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Returns False so the caller can count this entry as failed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroProgramaFidelidadeAdministradora", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single-field key IdLocal. Unlike the Administradora variant there is no company field, so
    ''' "6" alone selects the row.
    ''' </summary>
    Private Function _excluirParametroProgramaFidelidadeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroProgramaFidelidadeBP As New ParametroProgramaFidelidadeBP(LocalBDados, usuarioVO)
            Dim ParametroProgramaFidelidadeBO As New ParametroProgramaFidelidadeBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)


            ParametroProgramaFidelidadeBO = ParametroProgramaFidelidadeBP._obter(IdLocal)

            ' A missing row skips straight to clearing the entry.
            If ParametroProgramaFidelidadeBO IsNot Nothing Then
                ParametroProgramaFidelidadeBO.DefinirBDados(LocalBDados)
                ParametroProgramaFidelidadeBO._consultar()
                ParametroProgramaFidelidadeBO.IcSincronizando = True

                ParametroProgramaFidelidadeBO._excluir()

            End If

            ' If _excluir threw above, this line is never reached and the entry survives.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The event and the log receive the same message; only the event carries the counters.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroProgramaFidelidade", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single-field key IdLocal; any further fields in DsChave are ignored.
    ''' </summary>
    Private Function _excluirParametroPortalClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroPortalClienteBP As New ParametroPortalClienteBP(LocalBDados, usuarioVO)
            Dim ParametroPortalClienteBO As New ParametroPortalClienteBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)


            ParametroPortalClienteBO = ParametroPortalClienteBP._obter(IdLocal)

            ' The delete runs only for a row that _obter actually found.
            If ParametroPortalClienteBO IsNot Nothing Then
                ParametroPortalClienteBO.DefinirBDados(LocalBDados)
                ParametroPortalClienteBO._consultar()
                ParametroPortalClienteBO.IcSincronizando = True

                ParametroPortalClienteBO._excluir()

            End If

            ' The entry is removed whether or not a local row existed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failure reporting matches the other tables, differing only in the label.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroPortalCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key is IdLocal;CdEmpresa. For example, "5;1" gives IdLocal "5" and CdEmpresa "1".
    ''' </summary>
    Private Function _excluirParametroModoControleVendaCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroModoControleVendaCartaoBP As New ParametroModoControleVendaCartaoBP(LocalBDados, usuarioVO)
            Dim ParametroModoControleVendaCartaoBO As New ParametroModoControleVendaCartaoBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)


            ParametroModoControleVendaCartaoBO = ParametroModoControleVendaCartaoBP._obter(IdLocal, CdEmpresa)

            ' A Nothing result leaves the database unchanged but still lets the entry be cleared.
            If ParametroModoControleVendaCartaoBO IsNot Nothing Then
                ParametroModoControleVendaCartaoBO.DefinirBDados(LocalBDados)
                ParametroModoControleVendaCartaoBO._consultar()
                ParametroModoControleVendaCartaoBO.IcSincronizando = True

                ParametroModoControleVendaCartaoBO._excluir()

            End If

            ' The entry is cleared only after the local side has been handled.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Reaching here means the entry was not cleared, unless the clearing call itself was
            ' what threw.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroModoControleVendaCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Key is CdEmpresa;CdParametroLmc, with the company first, unlike the IdLocal-first layouts.
    ''' For example, "1;9" gives company "1" and parameter "9"; swapping them would look up a
    ''' different row or none.
    ''' </summary>
    Private Function _excluirParametroLmcLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroLmcBP As New ParametroLmcBP(LocalBDados, usuarioVO)
            Dim ParametroLmcBO As New ParametroLmcBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim CdEmpresa As String = ArrChave(0)
            Dim CdParametroLmc As String = ArrChave(1)


            ' Both fields are passed as strings exactly as split.
            ParametroLmcBO = ParametroLmcBP._obter(CdEmpresa, CdParametroLmc)

            If ParametroLmcBO IsNot Nothing Then
                ParametroLmcBO.DefinirBDados(LocalBDados)
                ParametroLmcBO._consultar()
                ParametroLmcBO.IcSincronizando = True

                ParametroLmcBO._excluir()

            End If

            ' Executed for both the found and not-found cases, never after an exception above.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Any failure, from splitting to clearing, yields False.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroLmc", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Single-field key IdLocal, read from the first position of DsChave.
    ''' </summary>
    Private Function _excluirParametroIntegracaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroIntegracaoBP As New ParametroIntegracaoBP(LocalBDados, usuarioVO)
            Dim ParametroIntegracaoBO As New ParametroIntegracaoBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)


            ParametroIntegracaoBO = ParametroIntegracaoBP._obter(IdLocal)

            ' The delete path runs only when a row exists locally.
            If ParametroIntegracaoBO IsNot Nothing Then
                ParametroIntegracaoBO.DefinirBDados(LocalBDados)
                ParametroIntegracaoBO._consultar()
                ParametroIntegracaoBO.IcSincronizando = True

                ParametroIntegracaoBO._excluir()

            End If

            ' Clearing happens after the local step, keeping the entry whenever the delete fails.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The exception is not rethrown; this logging is the only trace of it.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroIntegracao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Four-field key IdLocal;CdEmpresa;CdTerminal;CdMacTerminal. A key with three or fewer fields
    ''' fails at one of the reads below, and the fourth field is passed on verbatim as a string.
    ''' </summary>
    Private Function _excluirParametroImpressoraLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim ArrChave As String()

            Dim ParametroImpressoraBP As New ParametroImpressoraBP(LocalBDados, usuarioVO)
            Dim ParametroImpressoraBO As New ParametroImpressoraBO(LocalBDados)
            ArrChave = SincronizacaoBO.DsChave.Split(";")
            Dim IdLocal As String = ArrChave(0)
            Dim CdEmpresa As String = ArrChave(1)
            Dim CdTerminal As String = ArrChave(2)
            Dim CdMacTerminal As String = ArrChave(3)


            ParametroImpressoraBO = ParametroImpressoraBP._obter(IdLocal, CdEmpresa, CdTerminal, CdMacTerminal)

            ' A row not found locally still leads to clearing the entry and returning True.
            If ParametroImpressoraBO IsNot Nothing Then
                ParametroImpressoraBO.DefinirBDados(LocalBDados)
                ParametroImpressoraBO._consultar()
                ' The flag is raised right before _excluir, after the reload has filled the BO.
                ParametroImpressoraBO.IcSincronizando = True

                ParametroImpressoraBO._excluir()

            End If

            ' Last step, run only once the local delete succeeded or was skipped.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Error reporting here is identical to the other tables apart from the label.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ParametroImpressora", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

            Return False

        End Try

    End Function
End Class
