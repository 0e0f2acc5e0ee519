' Deletes records from the server database for queued synchronization entries, with one private
' function per table and every function built the same way. Each function splits the entry's
' DsChave on semicolons into key parts, in the order that table's _obter takes them. It then looks
' the record up through a BP built on this class's ServidorBDados and usuarioVO. When the record
' is found, the function rebinds it to that BP's BDados, reloads it, sets IcSincronizando and
' deletes it; the entry's IdSincronizacao then goes to _excluirSincronizacaoLocal. Any exception
' raises Andamento in the Erro state, is written to the text log under "Sincronizacao", and makes
' the function return False.
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports BriviLio.Valor.Comum
Imports System.Web.Script.Serialization

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Handles entries whose DsChave holds a one-part key. Only vetorChave(0) is read, so "7" and
    ''' "7;9" both look up code "7". Returns True once the entry has been passed to
    ''' _excluirSincronizacaoLocal, and False after any exception.
    ''' </summary>
    Private Function _excluirFonteIncidenciaImpostoServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFonteIncidenciaImposto As String

            ' The BP gets the server connection and the current user held by this class. The found
            ' object is later rebound to this BP's BDados, so the lookup and the delete share one
            ' database object.
            Dim FonteIncidenciaImpostoBP As New FonteIncidenciaImpostoBP(Me.ServidorBDados, usuarioVO)
            Dim fonteIncidenciaImpostoBO As New FonteIncidenciaImpostoBO(FonteIncidenciaImpostoBP.BDados)

            ' Splits on the semicolon character. If DsChave is Nothing, this throws and control
            ' goes to the Catch, so the entry is reported as an error instead of being skipped.
            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFonteIncidenciaImposto = vetorChave(0)

            ' The object built on the line above is replaced by whatever _obter returns. A Nothing
            ' result is the only case that skips the delete.
            fonteIncidenciaImpostoBO = FonteIncidenciaImpostoBP._obter(vsCdFonteIncidenciaImposto)

            ' A server record that is missing is not treated as an error. The delete is skipped,
            ' but the sync entry is still passed on below and the function returns True.
            If Not fonteIncidenciaImpostoBO Is Nothing Then
                ' Steps run in this order: bind to the BP's BDados, reload with _consultar, set
                ' IcSincronizando, then _excluir. The flag is set after the reload and before the
                ' delete, so _excluir sees it set.
                fonteIncidenciaImpostoBO.DefinirBDados(FonteIncidenciaImpostoBP.BDados)
                fonteIncidenciaImpostoBO._consultar()
                fonteIncidenciaImpostoBO.IcSincronizando = True
                fonteIncidenciaImpostoBO._excluir()
            End If

            ' Reached only when the lookup and delete finish without throwing. If _obter,
            ' _consultar or _excluir throws, this call is skipped and the entry is not passed on.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' Listeners receive the processed and total counts unchanged, together with the
            ' exception message and the Erro state. The exception is then logged and swallowed, so
            ' the caller sees only the False result.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FonteIncidenciaImposto", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a three-part key in the order folha, pessoa, funcionario. For example, "12;4;31" gives
    ''' vsCdFolhaDePagamento "12", vsCdPessoa "4" and vsCdFuncionario "31".
    ''' </summary>
    Private Function _excluirFolhaDePagamentoFuncionarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFolhaDePagamento, vsCdPessoa, vsCdFuncionario As String

            Dim FolhaDePagamentoFuncionarioBP As New FolhaDePagamentoFuncionarioBP(Me.ServidorBDados, usuarioVO)
            Dim folhaDePagamentoFuncionarioBO As New FolhaDePagamentoFuncionarioBO(FolhaDePagamentoFuncionarioBP.BDados)

            ' With fewer than three parts, vetorChave(2) throws IndexOutOfRangeException. For
            ' example, "12;4" ends in the Catch and returns False without touching the server.
            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFolhaDePagamento = vetorChave(0)
            vsCdPessoa = vetorChave(1)
            vsCdFuncionario = vetorChave(2)

            ' The three parts reach _obter as strings, in split order. No parsing or trimming is
            ' done, so "12; 4" would pass " 4" with its leading space.
            folhaDePagamentoFuncionarioBO = FolhaDePagamentoFuncionarioBP._obter(vsCdFolhaDePagamento, vsCdPessoa, vsCdFuncionario)

            If Not folhaDePagamentoFuncionarioBO Is Nothing Then
                folhaDePagamentoFuncionarioBO.DefinirBDados(FolhaDePagamentoFuncionarioBP.BDados)
                folhaDePagamentoFuncionarioBO._consultar()
                folhaDePagamentoFuncionarioBO.IcSincronizando = True
                folhaDePagamentoFuncionarioBO._excluir()
            End If

            ' Runs whether or not the record was found, so the entry is cleared in both cases.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FolhaDePagamentoFuncionario", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, folha then pessoa. For example, "12;4" gives "12" and "4". A third
    ''' part, if present, is ignored, and a single part throws on vetorChave(1).
    ''' </summary>
    Private Function _excluirFolhaDePagamentoServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFolhaDePagamento, vsCdPessoa As String

            Dim FolhaDePagamentoBP As New FolhaDePagamentoBP(Me.ServidorBDados, usuarioVO)
            Dim folhaDePagamentoBO As New FolhaDePagamentoBO(FolhaDePagamentoBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFolhaDePagamento = vetorChave(0)
            vsCdPessoa = vetorChave(1)

            ' Both key parts are passed to _obter exactly as they came out of the split.
            folhaDePagamentoBO = FolhaDePagamentoBP._obter(vsCdFolhaDePagamento, vsCdPessoa)

            If Not folhaDePagamentoBO Is Nothing Then
                folhaDePagamentoBO.DefinirBDados(FolhaDePagamentoBP.BDados)
                folhaDePagamentoBO._consultar()
                folhaDePagamentoBO.IcSincronizando = True
                folhaDePagamentoBO._excluir()
            End If

            ' Runs only after the delete step completes or is skipped because no record was found.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FolhaDePagamento", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a one-part key that is passed on as a string. Nothing here converts it to a date, so
    ''' the text in DsChave must already be in the form FeriadoBP._obter accepts.
    ''' </summary>
    Private Function _excluirFeriadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vdDtFeriado As String

            Dim FeriadoBP As New FeriadoBP(Me.ServidorBDados, usuarioVO)
            Dim feriadoBO As New FeriadoBO(FeriadoBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vdDtFeriado = vetorChave(0)

            ' If the text does not match any record, _obter's Nothing result simply skips the
            ' delete.
            feriadoBO = FeriadoBP._obter(vdDtFeriado)

            If Not feriadoBO Is Nothing Then
                feriadoBO.DefinirBDados(FeriadoBP.BDados)
                feriadoBO._consultar()
                feriadoBO.IcSincronizando = True
                feriadoBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Feriado", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a one-part key: vetorChave(0) becomes vsCdFechamentoDiario, and any later parts are
    ''' ignored.
    ''' </summary>
    Private Function _excluirFechamentoDiarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFechamentoDiario As String

            Dim FechamentoDiarioBP As New FechamentoDiarioBP(Me.ServidorBDados, usuarioVO)
            Dim fechamentoDiarioBO As New FechamentoDiarioBO(FechamentoDiarioBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFechamentoDiario = vetorChave(0)

            fechamentoDiarioBO = FechamentoDiarioBP._obter(vsCdFechamentoDiario)

            ' Same guard as the other tables: a missing record still leads to the entry being
            ' cleared and True being returned.
            If Not fechamentoDiarioBO Is Nothing Then
                fechamentoDiarioBO.DefinirBDados(FechamentoDiarioBP.BDados)
                fechamentoDiarioBO._consultar()
                fechamentoDiarioBO.IcSincronizando = True
                fechamentoDiarioBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FechamentoDiario", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a three-part key in the order fechamento, cartao, bandeira. For example, "20;3;2" gives
    ''' "20", "3" and "2", and a key with only two parts throws on vetorChave(2).
    ''' </summary>
    Private Function _excluirFechamentoCartaoBandeiraServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFechamentoCartao, vsCdCartao, vsCdBandeira As String

            Dim FechamentoCartaoBandeiraBP As New FechamentoCartaoBandeiraBP(Me.ServidorBDados, usuarioVO)
            Dim fechamentoCartaoBandeiraBO As New FechamentoCartaoBandeiraBO(FechamentoCartaoBandeiraBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFechamentoCartao = vetorChave(0)
            vsCdCartao = vetorChave(1)
            vsCdBandeira = vetorChave(2)

            ' The order here must match the order used when DsChave was written, because the parts
            ' are identified only by their position.
            fechamentoCartaoBandeiraBO = FechamentoCartaoBandeiraBP._obter(vsCdFechamentoCartao, vsCdCartao, vsCdBandeira)

            If Not fechamentoCartaoBandeiraBO Is Nothing Then
                fechamentoCartaoBandeiraBO.DefinirBDados(FechamentoCartaoBandeiraBP.BDados)
                fechamentoCartaoBandeiraBO._consultar()
                fechamentoCartaoBandeiraBO.IcSincronizando = True
                fechamentoCartaoBandeiraBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FechamentoCartaoBandeira", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, fechamento then cartao. This is the same first two parts as the
    ''' bandeira variant above, without the third.
    ''' </summary>
    Private Function _excluirFechamentoCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFechamentoCartao, vsCdCartao As String

            Dim FechamentoCartaoBP As New FechamentoCartaoBP(Me.ServidorBDados, usuarioVO)
            Dim fechamentoCartaoBO As New FechamentoCartaoBO(FechamentoCartaoBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFechamentoCartao = vetorChave(0)
            vsCdCartao = vetorChave(1)

            fechamentoCartaoBO = FechamentoCartaoBP._obter(vsCdFechamentoCartao, vsCdCartao)

            If Not fechamentoCartaoBO Is Nothing Then
                fechamentoCartaoBO.DefinirBDados(FechamentoCartaoBP.BDados)
                fechamentoCartaoBO._consultar()
                fechamentoCartaoBO.IcSincronizando = True
                fechamentoCartaoBO._excluir()
            End If

            ' An entry is cleared here only for the record it names; other entries are not
            ' touched.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FechamentoCartao", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key. The second part, vdDtFecDiario, stays a string and reaches _obter
    ''' unchanged.
    ''' </summary>
    Private Function _excluirFecDiarioServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFecDiario, vdDtFecDiario As String

            Dim FecDiarioBP As New FecDiarioBP(Me.ServidorBDados, usuarioVO)
            Dim fecDiarioBO As New FecDiarioBO(FecDiarioBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFecDiario = vetorChave(0)
            vdDtFecDiario = vetorChave(1)

            ' Any conversion of the second key part happens inside FecDiarioBP._obter, not here.
            fecDiarioBO = FecDiarioBP._obter(vsCdFecDiario, vdDtFecDiario)

            If Not fecDiarioBO Is Nothing Then
                fecDiarioBO.DefinirBDados(FecDiarioBP.BDados)
                fecDiarioBO._consultar()
                fecDiarioBO.IcSincronizando = True
                fecDiarioBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FecDiario", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, faturamento then cartao. For example, "8;3" gives
    ''' vsCdFaturamentoCartoes "8" and vsCdCartao "3".
    ''' </summary>
    Private Function _excluirFaturamentoCartoesServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFaturamentoCartoes, vsCdCartao As String

            Dim FaturamentoCartoesBP As New FaturamentoCartoesBP(Me.ServidorBDados, usuarioVO)
            Dim faturamentoCartoesBO As New FaturamentoCartoesBO(FaturamentoCartoesBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFaturamentoCartoes = vetorChave(0)
            vsCdCartao = vetorChave(1)

            faturamentoCartoesBO = FaturamentoCartoesBP._obter(vsCdFaturamentoCartoes, vsCdCartao)

            If Not faturamentoCartoesBO Is Nothing Then
                faturamentoCartoesBO.DefinirBDados(FaturamentoCartoesBP.BDados)
                faturamentoCartoesBO._consultar()
                faturamentoCartoesBO.IcSincronizando = True
                faturamentoCartoesBO._excluir()
            End If

            ' The entry's IdSincronizacao is taken from the same SincronizacaoBO whose DsChave was
            ' split above.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FaturamentoCartoes", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a one-part key: only vetorChave(0) is read, as vsCdFabricante.
    ''' </summary>
    Private Function _excluirFabricanteBombaServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdFabricante As String

            Dim FabricanteBombaBP As New FabricanteBombaBP(Me.ServidorBDados, usuarioVO)
            Dim fabricanteBombaBO As New FabricanteBombaBO(FabricanteBombaBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdFabricante = vetorChave(0)

            fabricanteBombaBO = FabricanteBombaBP._obter(vsCdFabricante)

            ' Record found: it is reloaded, flagged and deleted through FabricanteBombaBP's
            ' BDados.
            If Not fabricanteBombaBO Is Nothing Then
                fabricanteBombaBO.DefinirBDados(FabricanteBombaBP.BDados)
                fabricanteBombaBO._consultar()
                fabricanteBombaBO.IcSincronizando = True
                fabricanteBombaBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela FabricanteBomba", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, extrato then controle. For example, "15;900" gives vsCdExtratoTEF "15"
    ''' and vsCdControle "900".
    ''' </summary>
    Private Function _excluirExtratoTEFServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdExtratoTEF, vsCdControle As String

            Dim ExtratoTefBP As New ExtratoTefBP(Me.ServidorBDados, usuarioVO)
            Dim extratoTEFBO As New ExtratoTEFBO(ExtratoTefBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdExtratoTEF = vetorChave(0)
            vsCdControle = vetorChave(1)

            ' Passes both parts to ExtratoTefBP._obter in split order.
            extratoTEFBO = ExtratoTefBP._obter(vsCdExtratoTEF, vsCdControle)

            If Not extratoTEFBO Is Nothing Then
                extratoTEFBO.DefinirBDados(ExtratoTefBP.BDados)
                extratoTEFBO._consultar()
                extratoTEFBO.IcSincronizando = True
                extratoTEFBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ExtratoTEF", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, extrato then identificador. This differs from the EDI variant below,
    ''' where the cartao part comes first.
    ''' </summary>
    Private Function _excluirExtratoOFXServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdExtrato, vsCdIdentificador As String

            Dim ExtratoOFXBP As New ExtratoOFXBP(Me.ServidorBDados, usuarioVO)
            Dim extratoOFXBO As New ExtratoOFXBO(ExtratoOFXBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdExtrato = vetorChave(0)
            vsCdIdentificador = vetorChave(1)

            ' A key with a single part throws on vetorChave(1) before this lookup runs.
            extratoOFXBO = ExtratoOFXBP._obter(vsCdExtrato, vsCdIdentificador)

            If Not extratoOFXBO Is Nothing Then
                extratoOFXBO.DefinirBDados(ExtratoOFXBP.BDados)
                extratoOFXBO._consultar()
                extratoOFXBO.IcSincronizando = True
                extratoOFXBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ExtratoOFX", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a three-part key in the order cartao, extrato, identificador. For example, "3;15;77"
    ''' gives vsCdCartao "3", vsCdExtrato "15" and vsCdIdentificador "77".
    ''' </summary>
    Private Function _excluirExtratoEletronicoCartaoEDIServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdCartao, vsCdExtrato, vsCdIdentificador As String

            Dim ExtratoEletronicoCartaoEDIBP As New ExtratoEletronicoCartaoEDIBP(Me.ServidorBDados, usuarioVO)
            Dim extratoEletronicoCartaoEDIBO As New ExtratoEletronicoCartaoEDIBO(ExtratoEletronicoCartaoEDIBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdCartao = vetorChave(0)
            vsCdExtrato = vetorChave(1)
            vsCdIdentificador = vetorChave(2)

            ' The cartao part leads here, unlike the OFX variant, so a key built in extrato-first
            ' order would pass the wrong value to each position.
            extratoEletronicoCartaoEDIBO = ExtratoEletronicoCartaoEDIBP._obter(vsCdCartao, vsCdExtrato, vsCdIdentificador)

            If Not extratoEletronicoCartaoEDIBO Is Nothing Then
                extratoEletronicoCartaoEDIBO.DefinirBDados(ExtratoEletronicoCartaoEDIBP.BDados)
                extratoEletronicoCartaoEDIBO._consultar()
                extratoEletronicoCartaoEDIBO.IcSincronizando = True
                extratoEletronicoCartaoEDIBO._excluir()
            End If

            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ExtratoEletronicoCartaoEDI", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a two-part key, empresa then nota fiscal. For example, "1;5500" gives vsCdEmpresa "1"
    ''' and vsCdNotaFiscal "5500".
    ''' </summary>
    Private Function _excluirEventoNFeServidor(ByVal SincronizacaoBO As SincronizacaoBO, _
                                 ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim vetorChave As String()
            Dim vsCdEmpresa, vsCdNotaFiscal As String

            Dim EventoNFeBP As New EventoNFeBP(Me.ServidorBDados, usuarioVO)
            Dim eventoNFeBO As New EventoNFeBO(EventoNFeBP.BDados)

            vetorChave = SincronizacaoBO.DsChave.Split(";")
            vsCdEmpresa = vetorChave(0)
            vsCdNotaFiscal = vetorChave(1)

            eventoNFeBO = EventoNFeBP._obter(vsCdEmpresa, vsCdNotaFiscal)

            ' Reload, flag and delete follow the same order as in every other function in this
            ' class.
            If Not eventoNFeBO Is Nothing Then
                eventoNFeBO.DefinirBDados(EventoNFeBP.BDados)
                eventoNFeBO._consultar()
                eventoNFeBO.IcSincronizando = True
                eventoNFeBO._excluir()
            End If

            ' Clears the entry after the delete step or after the record was not found. Any
            ' exception above means this line is never reached.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True

        Catch ex As Exception
            ' The table name in this message tells the error apart from those of the other
            ' functions, since every function logs under the same "Sincronizacao" category.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela EventoNFe", _
                                      ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
