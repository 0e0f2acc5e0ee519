' Applies deletions received through synchronization to the local database, with one private
' function for each lookup table: document, expense, divergence, card, freight, cash and other
' types. Each function reads the record key from the SincronizacaoBO's DsChave. It then finds the
' business object through its BP class, built over LocalBDados and usuarioVO, and on that object
' calls _consultar, sets IcSincronizando and calls _excluir. After the local delete, or when no
' local record is found, the entry's IdSincronizacao goes to _excluirSincronizacaoServidor and the
' function returns True. Any exception skips that call, raises Andamento with an Erro status, is
' written to the text log and yields False instead of propagating.
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Helper
Imports System.ServiceModel

Partial Public Class AtualizacaoBP

#Region " Declaração de Variáveis de Instãncia Privadas "

#End Region

#Region " Excluir "

#Region " BaixaDespesaBP "

#Region " TipoDocumentoECF "

    ''' <summary>
    ''' Deletes the local TipoDocumentoECF record named by a sync entry. QtTotalDeRegistro and
    ''' QtRegistroProcessado are only forwarded to the Andamento event raised on failure; a
    ''' successful run raises no event here and just returns True.
    ''' </summary>
    Private Function _excluirTipoDocumentoECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            ' The BP is built on LocalBDados with usuarioVO and only looks up the record; the
            ' delete itself runs on the business object that _obter returns.
            Dim _TipoDocumentoECFBP As New TipoDocumentoECFBP(LocalBDados, usuarioVO)
            Dim _TipoDocumentoECFBO As New TipoDocumentoECFBO(LocalBDados)
            ' DsChave holds the key fields joined by ';'. For DsChave "12" the array is {"12"};
            ' for "12;3" only the first field, "12", is used by this table and the rest is
            ' ignored.
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoDocumentoECF As String = _campos(0)

            ' The result replaces the object constructed above. A Nothing result means the record
            ' is not in the local database, so the delete block is skipped.
            _TipoDocumentoECFBO = _TipoDocumentoECFBP._obter(_IdTipoDocumentoECF)

            If _TipoDocumentoECFBO IsNot Nothing Then

                ' Points the returned object at LocalBDados so that _consultar and _excluir below
                ' run against the local database.
                _TipoDocumentoECFBO.DefinirBDados(LocalBDados)
                With _TipoDocumentoECFBO
                    ' _consultar runs before the flag is assigned, and IcSincronizando is set to
                    ' True just before _excluir, so the delete call sees it as True.
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Reached both after a delete and when the record was absent, so an entry for a record
            ' that is already gone is still passed on and counted as success. If _obter,
            ' _consultar or _excluir throws, this call is not made for the entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The text names the table so a listener can tell which kind of deletion failed;
            ' ex.Message is passed as the detail, and both counts are forwarded unchanged.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoDocumentoECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Keeps the full exception in the "Sincronizacao" text log, beyond the message shown
            ' through the event.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The exception is swallowed; False is the only signal the caller gets that this entry
            ' was not applied.
            Return False
        End Try

    End Function

#End Region


#Region " TipoDocumentoDespesa "

    ''' <summary>
    ''' Same flow as the TipoDocumentoECF deletion, applied to TipoDocumentoDespesa and keyed by the
    ''' first ';' field of DsChave.
    ''' </summary>
    Private Function _excluirTipoDocumentoDespesaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoDocumentoDespesaBP As New TipoDocumentoDespesaBP(LocalBDados, usuarioVO)
            Dim _TipoDocumentoDespesaBO As New TipoDocumentoDespesaBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoDocumentoDespesa As String = _campos(0)

            ' Nothing means no local record; the method still falls through to
            ' _excluirSincronizacaoServidor and returns True.
            _TipoDocumentoDespesaBO = _TipoDocumentoDespesaBP._obter(_IdTipoDocumentoDespesa)

            If _TipoDocumentoDespesaBO IsNot Nothing Then

                _TipoDocumentoDespesaBO.DefinirBDados(LocalBDados)
                With _TipoDocumentoDespesaBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Runs only after the local step finished without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' Failure path identical to the other deletions apart from the table name in the
            ' message.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoDocumentoDespesa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoDivergenciaCaixa "

    ''' <summary>
    ''' Deletes a local TipoDivergenciaCaixa record for a sync entry, using only the first field of
    ''' DsChave as its id.
    ''' </summary>
    Private Function _excluirTipoDivergenciaCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoDivergenciaCaixaBP As New TipoDivergenciaCaixaBP(LocalBDados, usuarioVO)
            Dim _TipoDivergenciaCaixaBO As New TipoDivergenciaCaixaBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoDivergenciaCaixa As String = _campos(0)

            ' A missing record is not an error here; only exceptions lead to False.
            _TipoDivergenciaCaixaBO = _TipoDivergenciaCaixaBP._obter(_IdTipoDivergenciaCaixa)

            If _TipoDivergenciaCaixaBO IsNot Nothing Then

                _TipoDivergenciaCaixaBO.DefinirBDados(LocalBDados)
                With _TipoDivergenciaCaixaBO
                    ._consultar()
                    ' The flag is set on the reloaded object between _consultar and _excluir,
                    ' keeping the same call order as the other tables.
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Passes IdSincronizacao, not the record key, so the entry is identified by the sync
            ' record itself.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoDivergenciaCaixa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoDespesa "

    ''' <summary>
    ''' Deletes a local TipoDespesa record for a sync entry, with the same single-field key and
    ''' error handling as the functions above.
    ''' </summary>
    Private Function _excluirTipoDespesaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoDespesaBP As New TipoDespesaBP(LocalBDados, usuarioVO)
            Dim _TipoDespesaBO As New TipoDespesaBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            ' For DsChave "8" the id is "8"; a value such as "8;1" still yields "8".
            Dim _IdTipoDespesa As String = _campos(0)

            _TipoDespesaBO = _TipoDespesaBP._obter(_IdTipoDespesa)

            If _TipoDespesaBO IsNot Nothing Then

                _TipoDespesaBO.DefinirBDados(LocalBDados)
                With _TipoDespesaBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Both the found and not-found cases end here with True.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoDespesa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoCTE - TipoCtrc "

    ''' <summary>
    ''' Like the single-key deletions, but the key has two parts, the type id and the layout number,
    ''' and _obter needs both to find the TipoCtrc record.
    ''' </summary>
    Private Function _excluirTipoCtrcLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCtrcBP As New TipoCtrcBP(LocalBDados, usuarioVO)
            Dim _TipoCtrcBO As New TipoCtrcBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCtrc As String = _campos(0)
            ' Worked example: DsChave "5;2" gives _IdTipoCtrc "5" and _NrLayout "2". A key with no
            ' ';' yields a one-element array, so reading index 1 throws IndexOutOfRangeException;
            ' the Catch turns that into an Erro event, a log entry and False, without calling
            ' _excluirSincronizacaoServidor.
            Dim _NrLayout As String = _campos(1)

            ' Both parts stay strings and are passed in id, layout order, the same order they
            ' appear in DsChave.
            _TipoCtrcBO = _TipoCtrcBP._obter(_IdTipoCtrc, _NrLayout)

            If _TipoCtrcBO IsNot Nothing Then

                _TipoCtrcBO.DefinirBDados(LocalBDados)
                With _TipoCtrcBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Reached only when both key parts were present and the local step did not throw.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCtrc", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Mirrors the TipoCtrc deletion for TipoCTe, with the same id;layout key in DsChave and the
    ''' same failure when the layout part is absent.
    ''' </summary>
    Private Function _excluirTipoCTeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCTeBP As New TipoCTeBP(LocalBDados, usuarioVO)
            Dim _TipoCTeBO As New TipoCTeBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCTe As String = _campos(0)
            ' For DsChave "3;1" the layout is "1"; for "3" this index is out of range and control
            ' goes straight to the Catch.
            Dim _NrLayout As String = _campos(1)

            ' The record is looked up by the id and layout pair, not by the id alone.
            _TipoCTeBO = _TipoCTeBP._obter(_IdTipoCTe, _NrLayout)

            If _TipoCTeBO IsNot Nothing Then

                _TipoCTeBO.DefinirBDados(LocalBDados)
                With _TipoCTeBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            ' The message names TipoCTe, which distinguishes these failures from the TipoCtrc ones
            ' logged above.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCTe", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#End Region

#Region " TipoCorrecaoNotaSaida "

    ''' <summary>
    ''' Deletes a local TipoCorrecaoNotaSaida record for a sync entry, keyed by the first ';' field
    ''' of DsChave.
    ''' </summary>
    Private Function _excluirTipoCorrecaoNotaSaidaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCorrecaoNotaSaidaBP As New TipoCorrecaoNotaSaidaBP(LocalBDados, usuarioVO)
            Dim _TipoCorrecaoNotaSaidaBO As New TipoCorrecaoNotaSaidaBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCorrecaoNotaSaida As String = _campos(0)

            ' Nothing skips the delete but not the _excluirSincronizacaoServidor call below.
            _TipoCorrecaoNotaSaidaBO = _TipoCorrecaoNotaSaidaBP._obter(_IdTipoCorrecaoNotaSaida)

            If _TipoCorrecaoNotaSaidaBO IsNot Nothing Then

                _TipoCorrecaoNotaSaidaBO.DefinirBDados(LocalBDados)
                With _TipoCorrecaoNotaSaidaBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Any exception in the lines above leaves this call out for the entry and returns
            ' False.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCorrecaoNotaSaida", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoContaAReceber "

    ''' <summary>
    ''' Deletes a local TipoContaAReceber record for a sync entry, with the single-field key used by
    ''' most tables here.
    ''' </summary>
    Private Function _excluirTipoContaAReceberLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoContaAReceberBP As New TipoContaAReceberBP(LocalBDados, usuarioVO)
            Dim _TipoContaAReceberBO As New TipoContaAReceberBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoContaAReceber As String = _campos(0)

            ' When no record is found, the flow is the same as for a completed delete.
            _TipoContaAReceberBO = _TipoContaAReceberBP._obter(_IdTipoContaAReceber)

            If _TipoContaAReceberBO IsNot Nothing Then

                _TipoContaAReceberBO.DefinirBDados(LocalBDados)
                With _TipoContaAReceberBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' The return value reflects only whether an exception occurred, not whether a record
            ' was actually removed.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoContaAReceber", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoContaAPagar "

    ''' <summary>
    ''' Deletes a local TipoContaAPagar record for a sync entry, following the same lookup, reload,
    ''' flag and delete sequence.
    ''' </summary>
    Private Function _excluirTipoContaAPagarLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoContaAPagarBP As New TipoContaAPagarBP(LocalBDados, usuarioVO)
            Dim _TipoContaAPagarBO As New TipoContaAPagarBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoContaAPagar As String = _campos(0)

            ' The BO assigned here is the one that gets DefinirBDados, _consultar and _excluir
            ' below.
            _TipoContaAPagarBO = _TipoContaAPagarBP._obter(_IdTipoContaAPagar)

            If _TipoContaAPagarBO IsNot Nothing Then

                _TipoContaAPagarBO.DefinirBDados(LocalBDados)
                With _TipoContaAPagarBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' True is returned even when nothing was deleted locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoContaAPagar", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoImportacaoVendaECF "

    ''' <summary>
    ''' Deletes a local TipoImportacaoVendaECF record for a sync entry, keyed by the first field of
    ''' DsChave.
    ''' </summary>
    Private Function _excluirTipoImportacaoVendaECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoImportacaoVendaECFBP As New TipoImportacaoVendaECFBP(LocalBDados, usuarioVO)
            Dim _TipoImportacaoVendaECFBO As New TipoImportacaoVendaECFBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoImportacaoVendaECF As String = _campos(0)

            ' Only the first key field is passed to _obter; extra fields in DsChave have no
            ' effect.
            _TipoImportacaoVendaECFBO = _TipoImportacaoVendaECFBP._obter(_IdTipoImportacaoVendaECF)

            If _TipoImportacaoVendaECFBO IsNot Nothing Then

                _TipoImportacaoVendaECFBO.DefinirBDados(LocalBDados)
                With _TipoImportacaoVendaECFBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Called once for each entry processed without an exception.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoImportacaoVendaECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region " TipoApuracaoPisCofins "

    ''' <summary>
    ''' Deletes a local TipoApuracaoPisCofins record for a sync entry, with the single-field key and
    ''' the shared error handling.
    ''' </summary>
    Private Function _excluirTipoApuracaoPisCofinsLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoApuracaoPisCofinsBP As New TipoApuracaoPisCofinsBP(LocalBDados, usuarioVO)
            Dim _TipoApuracaoPisCofinsBO As New TipoApuracaoPisCofinsBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoApuracaoPisCofins As String = _campos(0)

            ' A Nothing result skips the delete without raising any event.
            _TipoApuracaoPisCofinsBO = _TipoApuracaoPisCofinsBP._obter(_IdTipoApuracaoPisCofins)

            If _TipoApuracaoPisCofinsBO IsNot Nothing Then

                _TipoApuracaoPisCofinsBO.DefinirBDados(LocalBDados)
                With _TipoApuracaoPisCofinsBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Only after this call does the method report success.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoApuracaoPisCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#Region "  Excluir Cartões"

#Region " TipoCartaoCliente "

    ''' <summary>
    ''' Deletes a local TipoCartaoCliente record for a sync entry, using the same single-field key
    ''' as TipoCartao below.
    ''' </summary>
    Private Function _excluirTipoCartaoClienteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCartaoClienteBP As New TipoCartaoClienteBP(LocalBDados, usuarioVO)
            Dim _TipoCartaoClienteBO As New TipoCartaoClienteBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCartaoCliente As String = _campos(0)

            ' The lookup goes through the BP built on LocalBDados, so only local records are
            ' found.
            _TipoCartaoClienteBO = _TipoCartaoClienteBP._obter(_IdTipoCartaoCliente)

            If _TipoCartaoClienteBO IsNot Nothing Then

                _TipoCartaoClienteBO.DefinirBDados(LocalBDados)
                With _TipoCartaoClienteBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Reached whether or not a local record was deleted.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCartaoCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region


#Region " TipoCartao "

    ''' <summary>
    ''' Deletes a local TipoCartao record for a sync entry; the flow matches TipoCartaoCliente apart
    ''' from the types and the table name in the message.
    ''' </summary>
    Private Function _excluirTipoCartaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCartaoBP As New TipoCartaoBP(LocalBDados, usuarioVO)
            Dim _TipoCartaoBO As New TipoCartaoBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCartao As String = _campos(0)

            ' When the record is absent the delete is skipped, and the method still returns True.
            _TipoCartaoBO = _TipoCartaoBP._obter(_IdTipoCartao)

            If _TipoCartaoBO IsNot Nothing Then

                _TipoCartaoBO.DefinirBDados(LocalBDados)
                With _TipoCartaoBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' An exception thrown before this point means this call is not made for the entry.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#End Region

#Region "Carta Frete"
#Region " CartaFrete "

    ''' <summary>
    ''' Deletes a local TipoCartaFrete record for a sync entry, keyed by the first ';' field of
    ''' DsChave.
    ''' </summary>
    Private Function _excluirTipoCartaFreteLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCartaFreteBP As New TipoCartaFreteBP(LocalBDados, usuarioVO)
            Dim _TipoCartaFreteBO As New TipoCartaFreteBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCartaFrete As String = _campos(0)

            ' A Nothing result means there is nothing local to delete.
            _TipoCartaFreteBO = _TipoCartaFreteBP._obter(_IdTipoCartaFrete)

            If _TipoCartaFreteBO IsNot Nothing Then

                _TipoCartaFreteBO.DefinirBDados(LocalBDados)
                With _TipoCartaFreteBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Runs after either outcome of the lookup when no exception occurred.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCartaFrete", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try

    End Function

#End Region

#End Region

#Region " TipoCaixa "

    ''' <summary>
    ''' Deletes a local TipoCaixa record for a sync entry, with the same single-field key as most
    ''' tables here.
    ''' </summary>
    Private Function _excluirTipoCaixaLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean

        Try

            Dim _TipoCaixaBP As New TipoCaixaBP(LocalBDados, usuarioVO)
            Dim _TipoCaixaBO As New TipoCaixaBO(LocalBDados)
            Dim _campos() As String = SincronizacaoBO.DsChave.Split(";")
            Dim _IdTipoCaixa As String = _campos(0)

            ' The result decides whether _consultar and _excluir run at all.
            _TipoCaixaBO = _TipoCaixaBP._obter(_IdTipoCaixa)

            If _TipoCaixaBO IsNot Nothing Then

                _TipoCaixaBO.DefinirBDados(LocalBDados)
                With _TipoCaixaBO
                    ._consultar()
                    .IcSincronizando = True
                    ._excluir()
                End With

            End If

            ' Like every function in this class, success ends with this call followed by True.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)

            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela TipoCaixa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            ' The caller sees False; the details are available only through the Andamento event
            ' and the log file.
            Return False
        End Try

    End Function

#End Region

#End Region

End Class
