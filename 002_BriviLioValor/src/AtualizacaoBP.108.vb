' Applies deletions recorded in the synchronization queue to the server database, one table per
' method. Every method follows the same path: it builds the table's BP on ServidorBDados with
' usuarioVO, splits SincronizacaoBO.DsChave on ';' into positional key parts, and loads the record
' with _obter. A found record is bound to the BP's BDados, reloaded with _consultar, flagged with
' IcSincronizando = True and deleted with _excluir. The local queue entry is then removed through
' _excluirSincronizacaoLocal. Any exception raises Andamento with the Erro status, is written
' through LogErrosEmTxt, and returns False, leaving the queue entry in place.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

    ''' <summary>
    ''' Deletes one MedidaTanque record on the server from a queue entry whose DsChave holds
    ''' "CdEmpresa;CdMedidaTanque". Returns True when the record was deleted or was not found, and
    ''' False on any exception.
    ''' </summary>
    Private Function _excluirMedidaTanqueServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New MedidaTanqueBP(ServidorBDados, usuarioVO)
            Dim OBO As New MedidaTanqueBO(OBP.BDados)
            ' Key parts are read by position, so their order in DsChave must match the order
            ' _obter expects. Fewer parts than expected throws IndexOutOfRangeException, which
            ' lands in the Catch. Extra parts are ignored.
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            ' With DsChave "1;25", CdEmpresa is "1" and CdMedidaTanque is "25". Both stay strings
            ' and are passed to _obter unconverted.
            Dim CdEmpresa As String = lsChave(0)
            Dim CdMedidaTanque As String = lsChave(1)
            ' OBO is replaced by whatever _obter returns, so the object built on the line above is
            ' not the one that gets deleted.
            OBO = OBP._obter(CdEmpresa, CdMedidaTanque)
            ' A record already missing on the server is not an error: the deletion is skipped, but
            ' the queue entry is still removed below.
            If Not OBO Is Nothing Then
                ' Binds the loaded object to the same BDados that OBP was built on, so _consultar
                ' and _excluir run against ServidorBDados.
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                ' The flag is set after _consultar and before _excluir, so the reload cannot
                ' overwrite it before the delete runs.
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            ' This line is reached only when no exception occurred, so a failed delete keeps its
            ' queue entry.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' QtRegistroProcessado and QtTotalDeRegistro are passed through unchanged, so
            ' listeners can place the error within the run. The text names the table so the
            ' failure can be told apart from those of sibling methods.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MedidaTanque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the MedidaTanque deletion, but the key has three parts:
    ''' "CdEmpresa;CdMedidaTanque;NrSequencial".
    ''' </summary>
    Private Function _excluirMedicaoDeTanqueServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New MedicaoDeTanqueBP(ServidorBDados, usuarioVO)
            Dim OBO As New MedicaoDeTanqueBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim CdMedidaTanque As String = lsChave(1)
            ' For DsChave "1;25;3", NrSequencial is "3". A two-part key fails here and returns
            ' False.
            Dim NrSequencial As String = lsChave(2)
            OBO = OBP._obter(CdEmpresa, CdMedidaTanque, NrSequencial)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MedicaoDeTanque", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes an MDFe record keyed by "CdEmpresa;CdMDFe".
    ''' </summary>
    Private Function _excluirMDFeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New MDFeBP(ServidorBDados, usuarioVO)
            Dim OBO As New MDFeBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim CdMDFe As String = lsChave(1)
            ' When the MDFe is not found, only the queue entry is removed and the method still
            ' returns True.
            OBO = OBP._obter(CdEmpresa, CdMDFe)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MDFe", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes an RFID mapping keyed by "CdEmpresa;CdAutomacao;IdentificacaoRFID".
    ''' </summary>
    Private Function _excluirMapeamentoIdentificacaoRFIDAutomacaoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New MapeamentoIdentificacaoRFIDAutomacaoBP(ServidorBDados, usuarioVO)
            Dim OBO As New MapeamentoIdentificacaoRFIDAutomacaoBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim CdAutomacao As String = lsChave(1)
            ' The third key part is used as a whole string. A ';' inside the identification would
            ' split it into an extra part, which the code ignores.
            Dim IdentificacaoRFID As String = lsChave(2)
            OBO = OBP._obter(CdEmpresa, CdAutomacao, IdentificacaoRFID)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MapeamentoIdentificacaoRFIDAutomacao", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a MapaResumoECF record whose four-part key is
    ''' "CdEmpresa;DtEmissao;NrCaixa;NrReducaoZ".
    ''' </summary>
    Private Function _excluirMapaResumoECFServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New MapaResumoECFBP(ServidorBDados, usuarioVO)
            Dim OBO As New MapaResumoECFBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            ' DtEmissao is passed to _obter as the raw text from DsChave, with no date parsing
            ' here.
            Dim DtEmissao As String = lsChave(1)
            Dim NrCaixa As String = lsChave(2)
            Dim NrReducaoZ As String = lsChave(3)
            ' With DsChave "1;<date>;2;150", the values passed are "1", the date text, "2" and
            ' "150", in that order.
            OBO = OBP._obter(CdEmpresa, DtEmissao, NrCaixa, NrReducaoZ)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela MapaResumoECF", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a ManifestacaoNFe record keyed by "CdEmpresa;IdManifestacaoNFe".
    ''' </summary>
    Private Function _excluirManifestacaoNFeServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New ManifestacaoNFeBP(ServidorBDados, usuarioVO)
            Dim OBO As New ManifestacaoNFeBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim IdManifestacaoNFe As String = lsChave(1)
            OBO = OBP._obter(CdEmpresa, IdManifestacaoNFe)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            ' The queue entry is cleared only after the optional delete has finished without an
            ' exception.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela ManifestacaoNFe", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LoteArquivoCNAB240 record keyed by "CdEmpresa;CdLayoutArquivoCNAB;NrSequencial".
    ''' </summary>
    Private Function _excluirLoteArquivoCNAB240Servidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LoteArquivoCNAB240BP(ServidorBDados, usuarioVO)
            Dim OBO As New LoteArquivoCNAB240BO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim CdLayoutArquivoCNAB As String = lsChave(1)
            Dim NrSequencial As String = lsChave(2)
            ' All three parts must be present. If any is missing, the Catch reports the error and
            ' the queue entry stays.
            OBO = OBP._obter(CdEmpresa, CdLayoutArquivoCNAB, NrSequencial)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LoteArquivoCNAB240", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogSitefPos record keyed by "CdEmpresa;NrLog".
    ''' </summary>
    Private Function _excluirLogSitefPosServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogSitefPosBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogSitefPosBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim NrLog As String = lsChave(1)
            ' With DsChave "2;900", the record requested is company "2", log "900".
            OBO = OBP._obter(CdEmpresa, NrLog)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogSitefPos", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogSiTefConvencional record. It uses the same two-part "CdEmpresa;NrLog" key as
    ''' LogSitefPos, but goes through its own BP and BO.
    ''' </summary>
    Private Function _excluirLogSiTefConvencionalServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogSiTefConvencionalBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogSiTefConvencionalBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim NrLog As String = lsChave(1)
            OBO = OBP._obter(CdEmpresa, NrLog)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            ' Runs whether or not the log record existed on the server.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogSiTefConvencional", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogPrecoProduto record keyed by "CdEmpresa;CdProduto;DtAlteracao".
    ''' </summary>
    Private Function _excluirLogPrecoProdutoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogPrecoProdutoBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogPrecoProdutoBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim CdProduto As String = lsChave(1)
            ' DtAlteracao is the raw third part of DsChave and is handed to _obter as a string.
            Dim DtAlteracao As String = lsChave(2)
            OBO = OBP._obter(CdEmpresa, CdProduto, DtAlteracao)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogPrecoProduto", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogNtkPosWeb record keyed by "CdEmpresa;NrLog".
    ''' </summary>
    Private Function _excluirLogNtkPosWebServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogNtkPosWebBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogNtkPosWebBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim NrLog As String = lsChave(1)
            ' If no record matches the pair, _excluir is skipped and the method returns True.
            OBO = OBP._obter(CdEmpresa, NrLog)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogNtkPosWeb", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogNtkConvencional record keyed by "CdEmpresa;NrLog". The flow is the same as the
    ''' other log tables.
    ''' </summary>
    Private Function _excluirLogNtkConvencionalServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogNtkConvencionalBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogNtkConvencionalBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim NrLog As String = lsChave(1)
            ' A DsChave of Nothing makes Split throw before this call, and that error also goes to
            ' the Catch.
            OBO = OBP._obter(CdEmpresa, NrLog)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogNtkConvencional", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a LogLiberacaoBico record keyed by "CdEmpresa;IdLogLiberacaoBico".
    ''' </summary>
    Private Function _excluirLogLiberacaoBicoServidor(SincronizacaoBO As SincronizacaoBO, QtTotalDeRegistro As Integer, QtRegistroProcessado As Integer) As Boolean
        Try
            Dim OBP As New LogLiberacaoBicoBP(ServidorBDados, usuarioVO)
            Dim OBO As New LogLiberacaoBicoBO(OBP.BDados)
            Dim lsChave() As String = SincronizacaoBO.DsChave.Split(";"c)
            Dim CdEmpresa As String = lsChave(0)
            Dim IdLogLiberacaoBico As String = lsChave(1)
            OBO = OBP._obter(CdEmpresa, IdLogLiberacaoBico)
            If Not OBO Is Nothing Then
                OBO.DefinirBDados(OBP.BDados)
                OBO._consultar()
                OBO.IcSincronizando = True
                OBO._excluir()
            End If
            ' Removes the processed queue entry only after the server-side step has completed.
            _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
            Return True
        Catch ex As Exception
            ' On failure the event carries the Erro status and the exception message, and the
            ' method returns False, so the caller can tell the entry was not processed.
            RaiseEvent Andamento(QtRegistroProcessado, "Exclusao Servidor da Tabela LogLiberacaoBico", ex.Message, Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
            LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
            Return False
        End Try
    End Function

End Class
