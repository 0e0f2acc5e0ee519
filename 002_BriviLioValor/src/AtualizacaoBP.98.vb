' Applies deletions recorded in synchronization entries to server-side tables, with one private
' function per table inside the AtualizacaoBP partial class. Each function splits the entry's
' DsChave on semicolons into key parts and looks up the record through that table's BP with
' _obter. When a record is found, it rebinds the record to the BP's BDados, reloads it with
' _consultar, sets IcSincronizando and calls _excluir. Whether or not a record was found, the
' pending entry is then dropped with _excluirSincronizacaoLocal and True is returned. Any
' exception instead raises Andamento with the table's label and Erro status, writes the exception
' to the text error log and returns False, so the entry stays in place.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Deletes the TipoCartaoCliente record named by the entry's key and then clears the entry. The
    ''' caller receives True or False instead of an exception, because every failure below is caught
    ''' here.
    ''' </summary>
    Private Function _excluirTipoCartaoClienteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTipoCartaoCliente As String
            Dim TipoCartaoClienteBP As New BriviLio.Valor.TipoCartaoClienteBP(ServidorBDados, usuarioVO)
            Dim TipoCartaoClienteBO As New BriviLio.Valor.TipoCartaoClienteBO(TipoCartaoClienteBP.BDados)

            ' Split breaks DsChave at each semicolon. For a key such as "5;x" only "5" is used,
            ' and extra parts are ignored. A DsChave of Nothing throws and goes to the Catch path.
            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTipoCartaoCliente = Chaves(0)
            ' The BO built above is replaced by whatever _obter returns. Nothing means no record
            ' matches the id, and then the delete is skipped.
            TipoCartaoClienteBO = TipoCartaoClienteBP._obter(IdTipoCartaoCliente)
            If Not TipoCartaoClienteBO Is Nothing Then
                ' Binds the found object to the BP's BDados, so _consultar and _excluir use the
                ' same connection that served the lookup.
                TipoCartaoClienteBO.DefinirBDados(TipoCartaoClienteBP.BDados)
                TipoCartaoClienteBO._consultar()
                ' Set after _consultar and just before _excluir, so the value in effect during the
                ' delete is True whatever the reload assigned.
                TipoCartaoClienteBO.IcSincronizando = True
                TipoCartaoClienteBO._excluir()
            End If
            ' Reached both after a delete and when no record was found, so a record that is
            ' already gone still counts as done. If _excluir throws, this line is skipped and the
            ' entry remains for later handling.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The processed and total counts pass through unchanged, so a listener can place this
            ' failure within the overall progress. The label names the table so the message
            ' identifies it.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCartaoCliente", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            ' Writes the full exception under the "Sincronizacao" category as well as raising the
            ' event. The two outputs are independent.
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TipoCartao entries with a single-part key. The steps are the same as for
    ''' TipoCartaoCliente, and only the BP/BO types and the error label differ.
    ''' </summary>
    Private Function _excluirTipoCartaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTipoCartao As String
            Dim TipoCartaoBP As New BriviLio.Valor.TipoCartaoBP(ServidorBDados, usuarioVO)
            Dim TipoCartaoBO As New BriviLio.Valor.TipoCartaoBO(TipoCartaoBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTipoCartao = Chaves(0)
            ' With a key such as "8", IdTipoCartao is "8" and _obter("8") decides whether a record
            ' exists.
            TipoCartaoBO = TipoCartaoBP._obter(IdTipoCartao)
            If Not TipoCartaoBO Is Nothing Then
                TipoCartaoBO.DefinirBDados(TipoCartaoBP.BDados)
                TipoCartaoBO._consultar()
                TipoCartaoBO.IcSincronizando = True
                TipoCartaoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCartao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TipoCartaFrete entries with a single-part key. Only Chaves(0) is read, so any
    ''' further parts in DsChave have no effect.
    ''' </summary>
    Private Function _excluirTipoCartaFreteServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTipoCartaFrete As String
            Dim TipoCartaFreteBP As New BriviLio.Valor.TipoCartaFreteBP(ServidorBDados, usuarioVO)
            Dim TipoCartaFreteBO As New BriviLio.Valor.TipoCartaFreteBO(TipoCartaFreteBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTipoCartaFrete = Chaves(0)
            TipoCartaFreteBO = TipoCartaFreteBP._obter(IdTipoCartaFrete)
            If Not TipoCartaFreteBO Is Nothing Then
                TipoCartaFreteBO.DefinirBDados(TipoCartaFreteBP.BDados)
                TipoCartaFreteBO._consultar()
                TipoCartaFreteBO.IcSincronizando = True
                TipoCartaFreteBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCartaFrete", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TipoCaixa entries with a single-part key. The key part is passed to _obter as text,
    ''' so any conversion to the column's type happens inside the BP.
    ''' </summary>
    Private Function _excluirTipoCaixaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTipoCaixa As String
            Dim TipoCaixaBP As New BriviLio.Valor.TipoCaixaBP(ServidorBDados, usuarioVO)
            Dim TipoCaixaBO As New BriviLio.Valor.TipoCaixaBO(TipoCaixaBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTipoCaixa = Chaves(0)
            TipoCaixaBO = TipoCaixaBP._obter(IdTipoCaixa)
            If Not TipoCaixaBO Is Nothing Then
                TipoCaixaBO.DefinirBDados(TipoCaixaBP.BDados)
                TipoCaixaBO._consultar()
                TipoCaixaBO.IcSincronizando = True
                TipoCaixaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoCaixa", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TipoApuracaoPisCofins entries with a single-part key. A missing record is not an
    ''' error, so the entry is still cleared and the function returns True.
    ''' </summary>
    Private Function _excluirTipoApuracaoPisCofinsServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTipoApuracaoPisCofins As String
            Dim TipoApuracaoPisCofinsBP As New BriviLio.Valor.TipoApuracaoPisCofinsBP(ServidorBDados, usuarioVO)
            Dim TipoApuracaoPisCofinsBO As New BriviLio.Valor.TipoApuracaoPisCofinsBO(TipoApuracaoPisCofinsBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTipoApuracaoPisCofins = Chaves(0)
            TipoApuracaoPisCofinsBO = TipoApuracaoPisCofinsBP._obter(IdTipoApuracaoPisCofins)
            If Not TipoApuracaoPisCofinsBO Is Nothing Then
                TipoApuracaoPisCofinsBO.DefinirBDados(TipoApuracaoPisCofinsBP.BDados)
                TipoApuracaoPisCofinsBO._consultar()
                TipoApuracaoPisCofinsBO.IcSincronizando = True
                TipoApuracaoPisCofinsBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TipoApuracaoPisCofins", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TermoLMC entries with a single-part key, in the same order: lookup, rebind, reload,
    ''' flag, delete, then clearing the entry.
    ''' </summary>
    Private Function _excluirTermoLMCServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTermoLMC As String
            Dim TermoLMCBP As New BriviLio.Valor.TermoLMCBP(ServidorBDados, usuarioVO)
            Dim TermoLMCBO As New BriviLio.Valor.TermoLMCBO(TermoLMCBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTermoLMC = Chaves(0)
            TermoLMCBO = TermoLMCBP._obter(IdTermoLMC)
            If Not TermoLMCBO Is Nothing Then
                TermoLMCBO.DefinirBDados(TermoLMCBP.BDados)
                TermoLMCBO._consultar()
                TermoLMCBO.IcSincronizando = True
                TermoLMCBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TermoLMC", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TerminalTEF entries whose key has two parts: the TEF terminal id first and the POS
    ''' terminal id second.
    ''' </summary>
    Private Function _excluirTerminalTEFServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTerminalTEF As String
            Dim IdTerminalPOS As String
            Dim TerminalTEFBP As New BriviLio.Valor.TerminalTEFBP(ServidorBDados, usuarioVO)
            Dim TerminalTEFBO As New BriviLio.Valor.TerminalTEFBO(TerminalTEFBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For DsChave "12;3", IdTerminalTEF is "12" and IdTerminalPOS is "3". A key with no
            ' semicolon has no Chaves(1), so the next line throws IndexOutOfRangeException, the
            ' Catch path returns False and the entry is kept.
            IdTerminalTEF = Chaves(0)
            IdTerminalPOS = Chaves(1)
            TerminalTEFBO = TerminalTEFBP._obter(IdTerminalTEF, IdTerminalPOS)
            If Not TerminalTEFBO Is Nothing Then
                TerminalTEFBO.DefinirBDados(TerminalTEFBP.BDados)
                TerminalTEFBO._consultar()
                TerminalTEFBO.IcSincronizando = True
                TerminalTEFBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TerminalTEF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TerminalDescarga entries with a two-part key: the unloading terminal id, then the
    ''' POS terminal id.
    ''' </summary>
    Private Function _excluirTerminalDescargaServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTerminalDescarga As String
            Dim IdTerminalPOS As String
            Dim TerminalDescargaBP As New BriviLio.Valor.TerminalDescargaBP(ServidorBDados, usuarioVO)
            Dim TerminalDescargaBO As New BriviLio.Valor.TerminalDescargaBO(TerminalDescargaBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' Both parts must be present. With "4;2" the lookup is _obter("4", "2"), and with the
            ' parts swapped a different record, or none, would match.
            IdTerminalDescarga = Chaves(0)
            IdTerminalPOS = Chaves(1)
            TerminalDescargaBO = TerminalDescargaBP._obter(IdTerminalDescarga, IdTerminalPOS)
            If Not TerminalDescargaBO Is Nothing Then
                TerminalDescargaBO.DefinirBDados(TerminalDescargaBP.BDados)
                TerminalDescargaBO._consultar()
                TerminalDescargaBO.IcSincronizando = True
                TerminalDescargaBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TerminalDescarga", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TEFHouse entries with a single-part key. Only Chaves(0) takes part in the lookup.
    ''' </summary>
    Private Function _excluirTEFHouseServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTEFHouse As String
            Dim TEFHouseBP As New BriviLio.Valor.TEFHouseBP(ServidorBDados, usuarioVO)
            Dim TEFHouseBO As New BriviLio.Valor.TEFHouseBO(TEFHouseBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            IdTEFHouse = Chaves(0)
            TEFHouseBO = TEFHouseBP._obter(IdTEFHouse)
            If Not TEFHouseBO Is Nothing Then
                TEFHouseBO.DefinirBDados(TEFHouseBP.BDados)
                TEFHouseBO._consultar()
                TEFHouseBO.IcSincronizando = True
                TEFHouseBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TEFHouse", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TecBan entries with a three-part key in the order tank, product, reading date.
    ''' </summary>
    Private Function _excluirTecBanServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTanque As String
            Dim Produto As String
            Dim DtLeitura As String
            Dim TecBanBP As New BriviLio.Valor.TecBanBP(ServidorBDados, usuarioVO)
            Dim TecBanBO As New BriviLio.Valor.TecBanBO(TecBanBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For "T1;P1;D1", IdTanque is "T1", Produto is "P1" and DtLeitura is "D1". The date
            ' stays a string, so its format must match what _obter expects.
            IdTanque = Chaves(0)
            Produto = Chaves(1)
            DtLeitura = Chaves(2)
            TecBanBO = TecBanBP._obter(IdTanque, Produto, DtLeitura)
            If Not TecBanBO Is Nothing Then
                TecBanBO.DefinirBDados(TecBanBP.BDados)
                TecBanBO._consultar()
                TecBanBO.IcSincronizando = True
                TecBanBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TecBan", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TarefaIdentificacaoRFIDAutomacao entries with a three-part key: system, company,
    ''' RFID reading id.
    ''' </summary>
    Private Function _excluirTarefaIdentificacaoRFIDAutomacaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdSistema As String
            Dim IdEmpresa As String
            Dim IdLeituraRFID As String
            Dim TarefaIdentificacaoRFIDAutomacaoBP As New BriviLio.Valor.TarefaIdentificacaoRFIDAutomacaoBP(ServidorBDados, usuarioVO)
            Dim TarefaIdentificacaoRFIDAutomacaoBO As New BriviLio.Valor.TarefaIdentificacaoRFIDAutomacaoBO(TarefaIdentificacaoRFIDAutomacaoBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For "S;E;R", the lookup is _obter("S", "E", "R"). Fewer than three parts makes
            ' Chaves(2) throw, and the function returns False through the Catch path.
            IdSistema = Chaves(0)
            IdEmpresa = Chaves(1)
            IdLeituraRFID = Chaves(2)
            TarefaIdentificacaoRFIDAutomacaoBO = TarefaIdentificacaoRFIDAutomacaoBP._obter(IdSistema, IdEmpresa, IdLeituraRFID)
            If Not TarefaIdentificacaoRFIDAutomacaoBO Is Nothing Then
                TarefaIdentificacaoRFIDAutomacaoBO.DefinirBDados(TarefaIdentificacaoRFIDAutomacaoBP.BDados)
                TarefaIdentificacaoRFIDAutomacaoBO._consultar()
                TarefaIdentificacaoRFIDAutomacaoBO.IcSincronizando = True
                TarefaIdentificacaoRFIDAutomacaoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TarefaIdentificacaoRFIDAutomacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles TanqueDesativado entries with a three-part key whose order differs from TecBan's:
    ''' tank, reading date, product.
    ''' </summary>
    Private Function _excluirTanqueDesativadoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTanque As String
            Dim DtLeitura As String
            Dim Produto As String
            Dim TanqueDesativadoBP As New BriviLio.Valor.TanqueDesativadoBP(ServidorBDados, usuarioVO)
            Dim TanqueDesativadoBO As New BriviLio.Valor.TanqueDesativadoBO(TanqueDesativadoBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For "T1;D1;P1", DtLeitura is "D1" and Produto is "P1". A key written in TecBan's
            ' order would hand the product to DtLeitura here.
            IdTanque = Chaves(0)
            DtLeitura = Chaves(1)
            Produto = Chaves(2)
            TanqueDesativadoBO = TanqueDesativadoBP._obter(IdTanque, DtLeitura, Produto)
            If Not TanqueDesativadoBO Is Nothing Then
                TanqueDesativadoBO.DefinirBDados(TanqueDesativadoBP.BDados)
                TanqueDesativadoBO._consultar()
                TanqueDesativadoBO.IcSincronizando = True
                TanqueDesativadoBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela TanqueDesativado", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles Tanque entries with a two-part key: tank id first, product second.
    ''' </summary>
    Private Function _excluirTanqueServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTanque As String
            Dim Produto As String
            Dim TanqueBP As New BriviLio.Valor.TanqueBP(ServidorBDados, usuarioVO)
            Dim TanqueBO As New BriviLio.Valor.TanqueBO(TanqueBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For "T1;P1", the lookup is _obter("T1", "P1"). A key with only the tank id fails on
            ' Chaves(1), and the entry is kept.
            IdTanque = Chaves(0)
            Produto = Chaves(1)
            TanqueBO = TanqueBP._obter(IdTanque, Produto)
            If Not TanqueBO Is Nothing Then
                TanqueBO.DefinirBDados(TanqueBP.BDados)
                TanqueBO._consultar()
                TanqueBO.IcSincronizando = True
                TanqueBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela Tanque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles SubGrupoContaDRE entries with a two-part key: the subgroup id first and the system
    ''' id second.
    ''' </summary>
    Private Function _excluirSubGrupoContaDREServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdSubGrupoContaDRE As String
            Dim IdSistema As String
            Dim SubGrupoContaDREBP As New BriviLio.Valor.SubGrupoContaDREBP(ServidorBDados, usuarioVO)
            Dim SubGrupoContaDREBO As New BriviLio.Valor.SubGrupoContaDREBO(SubGrupoContaDREBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' IdSistema is the second part here, while the RFID task reads it from the first part.
            ' For "10;2", the subgroup is "10" and the system is "2".
            IdSubGrupoContaDRE = Chaves(0)
            IdSistema = Chaves(1)
            SubGrupoContaDREBO = SubGrupoContaDREBP._obter(IdSubGrupoContaDRE, IdSistema)
            If Not SubGrupoContaDREBO Is Nothing Then
                SubGrupoContaDREBO.DefinirBDados(SubGrupoContaDREBP.BDados)
                SubGrupoContaDREBO._consultar()
                SubGrupoContaDREBO.IcSincronizando = True
                SubGrupoContaDREBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SubGrupoContaDRE", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Handles SisTubulacao entries with a two-part key: the piping id, then the product.
    ''' </summary>
    Private Function _excluirSisTubulacaoServidor(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
        Try
            Dim Chaves As String()
            Dim IdTubulacao As String
            Dim Produto As String
            Dim SisTubulacaoBP As New BriviLio.Valor.SisTubulacaoBP(ServidorBDados, usuarioVO)
            Dim SisTubulacaoBO As New BriviLio.Valor.SisTubulacaoBO(SisTubulacaoBP.BDados)

            Chaves = SincronizacaoBO.DsChave.Split(";")

            ' For "P7;G", IdTubulacao is "P7" and Produto is "G", passed to _obter in that order.
            IdTubulacao = Chaves(0)
            Produto = Chaves(1)
            SisTubulacaoBO = SisTubulacaoBP._obter(IdTubulacao, Produto)
            If Not SisTubulacaoBO Is Nothing Then
                SisTubulacaoBO.DefinirBDados(SisTubulacaoBP.BDados)
                SisTubulacaoBO._consultar()
                SisTubulacaoBO.IcSincronizando = True
                SisTubulacaoBO._excluir()
            End If
            ' Reached only when no exception occurred. Removing the entry marks this deletion as
            ' applied whether or not _obter found a record.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' The label "Exclusao Servidor da Tabela SisTubulacao" identifies which of these
            ' functions failed, since the rest of the Andamento call is the same across them.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela SisTubulacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function
End Class
