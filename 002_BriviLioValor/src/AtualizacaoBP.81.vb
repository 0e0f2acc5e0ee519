' Removes records from the local database when server synchronization entries ask for it, with one
' private function per table and the same steps in each. Each function takes a SincronizacaoBO
' whose DsChave holds the record's key fields joined by semicolons. It splits that key and loads
' the matching record through the table's BP `_obter`. If a record comes back, it binds the record
' to Me.LocalBDados, runs `_consultar`, sets IcSincronizando and calls `_excluir`, then clears the
' server entry through `_excluirSincronizacaoServidor` and returns True. If any step throws, it
' raises Andamento with the table label and an error status, writes to the "Sincronizacao" text
' log and returns False.
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Controlador

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Key layout is IdMovimento;NumeroItem. With DsChave "105;2" the split gives {"105","2"}, so
    ''' `_obter` receives "105" and "2" as strings, and any fields after the second are ignored.
    ''' </summary>
    Private Function _excluirManifestacaoNFeLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _manifestacaoNFeBP = New ManifestacaoNFeBP(Me.LocalBDados, Me.usuarioVO)
            Dim _manifestacaoNFeBO As New ManifestacaoNFeBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdMovimento As String = DsChave(0)
            ' A DsChave with no semicolon splits into a one-element array, so this index throws
            ' IndexOutOfRangeException. The Catch below then reports it and the server entry stays
            ' in place.
            Dim _NumeroItem As String = DsChave(1)

            ' The instance built above is replaced by whatever `_obter` returns. Nothing means no
            ' local row matched, and the delete is skipped.
            _manifestacaoNFeBO = _manifestacaoNFeBP._obter(_IdMovimento, _NumeroItem)
            If _manifestacaoNFeBO IsNot Nothing Then
                _manifestacaoNFeBO.DefinirBDados(Me.LocalBDados)
                ' The database is bound first, `_consultar` runs against it, and only then is
                ' IcSincronizando set, so the flag is on the object that `_excluir` acts on.
                _manifestacaoNFeBO._consultar()
                _manifestacaoNFeBO.IcSincronizando = True
                _manifestacaoNFeBO._excluir()
            End If

            ' This runs whether or not a local row was found, so a key with no local match still
            ' clears the server entry. It is skipped only when an earlier step throws.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The event is raised before the log write, so if an Andamento handler throws, the
            ' exception leaves this Catch before Escrever runs.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela ManifestacaoNFe", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdLoteArquivoCNAB;IdArquivoCNAB;NumeroLote, in that order, so "7;40;1" passes
    ''' "7", "40" and "1" to `_obter`. A key with only two fields fails at the third index and
    ''' returns False.
    ''' </summary>
    Private Function _excluirLoteArquivoCNAB240Local(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _loteArquivoCNAB240BP = New LoteArquivoCNAB240BP(Me.LocalBDados, Me.usuarioVO)
            Dim _loteArquivoCNAB240BO As New LoteArquivoCNAB240BO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLoteArquivoCNAB As String = DsChave(0)
            Dim _IdArquivoCNAB As String = DsChave(1)
            Dim _NumeroLote As String = DsChave(2)

            _loteArquivoCNAB240BO = _loteArquivoCNAB240BP._obter(_IdLoteArquivoCNAB, _IdArquivoCNAB, _NumeroLote)
            If _loteArquivoCNAB240BO IsNot Nothing Then
                _loteArquivoCNAB240BO.DefinirBDados(Me.LocalBDados)
                _loteArquivoCNAB240BO._consultar()
                _loteArquivoCNAB240BO.IcSincronizando = True
                ' If `_excluir` throws, the server call below is never reached, and the same
                ' synchronization entry stays pending on the server.
                _loteArquivoCNAB240BO._excluir()
            End If

            ' If this server call throws after the local delete succeeded, the function returns
            ' False, and the local removal is not undone here.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LoteArquivoCNAB240", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdLogSitefPos;IdRelogio, log id first and IdRelogio second. This is the
    ''' reverse of `_excluirLogPrecoProdutoLocal`, where IdRelogio leads.
    ''' </summary>
    Private Function _excluirLogSitefPosLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logSitefPosBP = New LogSitefPosBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logSitefPosBO As New LogSitefPosBO(Me.LocalBDados)

            ' A null DsChave makes this Split throw NullReferenceException, which is reported
            ' through the same Catch as any other failure.
            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLogSitefPos As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            _logSitefPosBO = _logSitefPosBP._obter(_IdLogSitefPos, _IdRelogio)
            If _logSitefPosBO IsNot Nothing Then
                _logSitefPosBO.DefinirBDados(Me.LocalBDados)
                _logSitefPosBO._consultar()
                _logSitefPosBO.IcSincronizando = True
                _logSitefPosBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The label text names the table, and it is the only part of the event that tells
            ' error reports from the different functions in this class apart.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogSitefPos", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is Data;IdRelogio. Data is passed as the raw text from DsChave with no parsing
    ''' here, so its format is whatever the entry holds.
    ''' </summary>
    Private Function _excluirLogSiTefConvencionalLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logSiTefConvencionalBP = New LogSiTefConvencionalBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logSiTefConvencionalBO As New LogSiTefConvencionalBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _Data As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            ' This is a lookup only; nothing changes in the database until `_excluir` below.
            _logSiTefConvencionalBO = _logSiTefConvencionalBP._obter(_Data, _IdRelogio)
            If _logSiTefConvencionalBO IsNot Nothing Then
                _logSiTefConvencionalBO.DefinirBDados(Me.LocalBDados)
                _logSiTefConvencionalBO._consultar()
                _logSiTefConvencionalBO.IcSincronizando = True
                _logSiTefConvencionalBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogSiTefConvencional", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has three fields, IdRelogio;IdProduto;Data. The first two go to `_obter` in that
    ''' order, and the third, Data, goes unparsed.
    ''' </summary>
    Private Function _excluirLogPrecoProdutoLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logPrecoProdutoBP = New LogPrecoProdutoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logPrecoProdutoBO As New LogPrecoProdutoBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdRelogio As String = DsChave(0)
            Dim _IdProduto As String = DsChave(1)
            Dim _Data As String = DsChave(2)

            _logPrecoProdutoBO = _logPrecoProdutoBP._obter(_IdRelogio, _IdProduto, _Data)
            ' When the row exists, it is reloaded through `_consultar` before deletion rather than
            ' deleted straight from the object `_obter` returned.
            If _logPrecoProdutoBO IsNot Nothing Then
                _logPrecoProdutoBO.DefinirBDados(Me.LocalBDados)
                _logPrecoProdutoBO._consultar()
                _logPrecoProdutoBO.IcSincronizando = True
                _logPrecoProdutoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogPrecoProduto", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key has the same two-field shape as `_excluirLogSitefPosLocal`, log id then IdRelogio.
    ''' </summary>
    Private Function _excluirLogNtkPosWebLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logNtkPosWebBP = New LogNtkPosWebBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logNtkPosWebBO As New LogNtkPosWebBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLogNtkPosWeb As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            ' `_obter` is called even when a field is empty. For example, "12;" splits into
            ' {"12",""} and passes an empty IdRelogio, and how that is matched depends on
            ' `_obter`.
            _logNtkPosWebBO = _logNtkPosWebBP._obter(_IdLogNtkPosWeb, _IdRelogio)
            If _logNtkPosWebBO IsNot Nothing Then
                _logNtkPosWebBO.DefinirBDados(Me.LocalBDados)
                _logNtkPosWebBO._consultar()
                _logNtkPosWebBO.IcSincronizando = True
                _logNtkPosWebBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogNtkPosWeb", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdLogNtkConvencional;IdRelogio.
    ''' </summary>
    Private Function _excluirLogNtkConvencionalLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logNtkConvencionalBP = New LogNtkConvencionalBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logNtkConvencionalBO As New LogNtkConvencionalBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLogNtkConvencional As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            _logNtkConvencionalBO = _logNtkConvencionalBP._obter(_IdLogNtkConvencional, _IdRelogio)
            If _logNtkConvencionalBO IsNot Nothing Then
                _logNtkConvencionalBO.DefinirBDados(Me.LocalBDados)
                _logNtkConvencionalBO._consultar()
                _logNtkConvencionalBO.IcSincronizando = True
                _logNtkConvencionalBO._excluir()
            End If

            ' A missing row and a deleted row both end here with True, so the return value does
            ' not show whether anything was removed locally.
            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogNtkConvencional", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdLogLiberacaoBico;IdRelogio. "9;2;extra" would still work, since only indexes
    ''' 0 and 1 are read.
    ''' </summary>
    Private Function _excluirLogLiberacaoBicoLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logLiberacaoBicoBP = New LogLiberacaoBicoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logLiberacaoBicoBO As New LogLiberacaoBicoBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLogLiberacaoBico As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            _logLiberacaoBicoBO = _logLiberacaoBicoBP._obter(_IdLogLiberacaoBico, _IdRelogio)
            If _logLiberacaoBicoBO IsNot Nothing Then
                _logLiberacaoBicoBO.DefinirBDados(Me.LocalBDados)
                _logLiberacaoBicoBO._consultar()
                _logLiberacaoBicoBO.IcSincronizando = True
                _logLiberacaoBicoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogLiberacaoBico", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Every function in this class logs under the same "Sincronizacao" category, whatever
            ' the table.
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdRelogio;Data, the opposite order from `_excluirLogSiTefConvencionalLocal`,
    ''' which takes Data;IdRelogio.
    ''' </summary>
    Private Function _excluirLogFechamentoDiarioLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logFechamentoDiarioBP = New LogFechamentoDiarioBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logFechamentoDiarioBO As New LogFechamentoDiarioBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdRelogio As String = DsChave(0)
            Dim _Data As String = DsChave(1)

            ' Fields in the wrong order would not raise here. `_obter` would look up other values
            ' and may return Nothing, which leaves the local row in place yet still clears the
            ' server entry.
            _logFechamentoDiarioBO = _logFechamentoDiarioBP._obter(_IdRelogio, _Data)
            If _logFechamentoDiarioBO IsNot Nothing Then
                _logFechamentoDiarioBO.DefinirBDados(Me.LocalBDados)
                _logFechamentoDiarioBO._consultar()
                _logFechamentoDiarioBO.IcSincronizando = True
                _logFechamentoDiarioBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogFechamentoDiario", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This is the widest key in this class, with four fields:
    ''' IdRelogio;Data;NumeroDoCupom;TpDocumento. NumeroDoCupom is the third field and TpDocumento
    ''' the fourth, so a three-field key throws at index 3 and returns False.
    ''' </summary>
    Private Function _excluirLogDocumentoEmitidoECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _logDocumentoEmitidoECFBP = New LogDocumentoEmitidoECFBP(Me.LocalBDados, Me.usuarioVO)
            Dim _logDocumentoEmitidoECFBO As New LogDocumentoEmitidoECFBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdRelogio As String = DsChave(0)
            Dim _Data As String = DsChave(1)
            Dim _NumeroDoCupom As String = DsChave(2)
            Dim _TpDocumento As String = DsChave(3)

            _logDocumentoEmitidoECFBO = _logDocumentoEmitidoECFBP._obter(_IdRelogio, _Data, _NumeroDoCupom, _TpDocumento)
            If _logDocumentoEmitidoECFBO IsNot Nothing Then
                _logDocumentoEmitidoECFBO.DefinirBDados(Me.LocalBDados)
                _logDocumentoEmitidoECFBO._consultar()
                _logDocumentoEmitidoECFBO.IcSincronizando = True
                _logDocumentoEmitidoECFBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LogDocumentoEmitidoECF", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdRelogio;IdMovimento;DtMovimento, the same as in `_excluirLmcLocal`. The two
    ''' functions differ only in the classes used and the error label.
    ''' </summary>
    Private Function _excluirLmcEmAndamentoLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _lmcEmAndamentoBP = New LmcEmAndamentoBP(Me.LocalBDados, Me.usuarioVO)
            Dim _lmcEmAndamentoBO As New LmcEmAndamentoBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdRelogio As String = DsChave(0)
            Dim _IdMovimento As String = DsChave(1)
            Dim _DtMovimento As String = DsChave(2)

            _lmcEmAndamentoBO = _lmcEmAndamentoBP._obter(_IdRelogio, _IdMovimento, _DtMovimento)
            If _lmcEmAndamentoBO IsNot Nothing Then
                _lmcEmAndamentoBO.DefinirBDados(Me.LocalBDados)
                _lmcEmAndamentoBO._consultar()
                _lmcEmAndamentoBO.IcSincronizando = True
                _lmcEmAndamentoBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela LmcEmAndamento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key matches `_excluirLmcEmAndamentoLocal`, so one DsChave value could address either
    ''' table. Which function runs decides the table.
    ''' </summary>
    Private Function _excluirLmcLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _lmcBP = New LmcBP(Me.LocalBDados, Me.usuarioVO)
            Dim _lmcBO As New LmcBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdRelogio As String = DsChave(0)
            Dim _IdMovimento As String = DsChave(1)
            Dim _DtMovimento As String = DsChave(2)

            _lmcBO = _lmcBP._obter(_IdRelogio, _IdMovimento, _DtMovimento)
            If _lmcBO IsNot Nothing Then
                _lmcBO.DefinirBDados(Me.LocalBDados)
                _lmcBO._consultar()
                _lmcBO.IcSincronizando = True
                _lmcBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Lmc", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key layout is IdLembrete;IdRelogio, with the reminder id first.
    ''' </summary>
    Private Function _excluirLembreteLocal(ByVal SincronizacaoBO As SincronizacaoBO, _
                                       ByVal QtTotalDeRegistro As Integer, _
                                       ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim _lembreteBP = New LembreteBP(Me.LocalBDados, Me.usuarioVO)
            Dim _lembreteBO As New LembreteBO(Me.LocalBDados)

            Dim DsChave = SincronizacaoBO.DsChave.Split(";")
            Dim _IdLembrete As String = DsChave(0)
            Dim _IdRelogio As String = DsChave(1)

            _lembreteBO = _lembreteBP._obter(_IdLembrete, _IdRelogio)
            If _lembreteBO IsNot Nothing Then
                _lembreteBO.DefinirBDados(Me.LocalBDados)
                _lembreteBO._consultar()
                _lembreteBO.IcSincronizando = True
                _lembreteBO._excluir()
            End If

            _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
            ' Success raises no Andamento event. Progress is reported from here only on failure,
            ' with AndamentoProcessamento.Erro.
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela Lembrete", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
            Comum.LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
