' Copies single records named in the local sync queue from the local database to the server
' database, with one private function per table and the same sequence in each. Each function
' splits the queue entry's DsChave on semicolons into the table's key fields. It loads the record
' through a BP bound to LocalBDados, rebinds the loaded BO to the server connection and saves it
' there, then deletes the queue entry locally. Errors go to the Andamento event and the text log.
' Two connection-failure messages are rethrown; any other error returns False and keeps the queue
' entry.
Imports BriviLio.Valor.Comum

Partial Public Class AtualizacaoBP

  ''' <summary>
  ''' Returns True once the queue entry is removed, including when the record no longer exists
  ''' locally. Returns False for a non-connection error, and the entry is then kept. Both count
  ''' parameters are only passed through to Andamento.
  ''' </summary>
  Private Function _enviarLogSitefPos(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _LogSitefPosBO As LogSitefPosBO = Nothing
    Try
      ' Two BPs over the same table, one per connection: the local one reads the record, and the
      ' server one only supplies its BDados for the save.
      Dim _LogSitefPosBPLocal = New LogSitefPosBP(LocalBDados, usuarioVO)
      Dim _LogSitefPosBPServidor = New LogSitefPosBP(ServidorBDados, usuarioVO)
      _LogSitefPosBO = New LogSitefPosBO(_LogSitefPosBPServidor.BDados)

      ' The key is positional: for a DsChave of "15;3", Chave(0) is "15" and Chave(1) is "3". A
      ' key with no semicolon gives a one-element array, so Chave(1) throws
      ' IndexOutOfRangeException, which the Catch turns into False.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdLogSitefPos As String = Chave(0)
      Dim NrSequencia As String = Chave(1)

      ' Read from the local database with the key parts still as strings; Nothing means no local
      ' row matched.
      _LogSitefPosBO = _LogSitefPosBPLocal._obter(IdLogSitefPos, NrSequencia)
      If _LogSitefPosBO IsNot Nothing Then
        _LogSitefPosBO.IcSincronizando = True
        ' Rebinding the BO to the server connection before _salvar is what sends the write to the
        ' server rather than back to the connection it was loaded from.
        _LogSitefPosBO.DefinirBDados(_LogSitefPosBPServidor.BDados)
        _LogSitefPosBO._salvar()
      End If
        ' Runs only after the save completed without throwing, and also when no local row was
        ' found, so an entry whose record has vanished is discarded instead of retried.
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      ' The processed and total counts go out unchanged, so the listener can place this error
      ' within the run.
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LogSitefPos", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      ' Matching is by substring of the exception message, so only messages containing this exact
      ' Portuguese text are rethrown; anything worded differently falls through to the Else
      ' branch.
      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        ' Any other failure, such as a short key or a save error, is reported but leaves the queue
        ' entry in place for a later pass.
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Same sequence as the LogSitefPos sender, but the LoteArquivoCNAB240 key has three parts.
  ''' </summary>
  Private Function _enviarLoteArquivoCNAB240(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _LoteArquivoCNAB240BO As LoteArquivoCNAB240BO = Nothing
    Try
      Dim _LoteArquivoCNAB240BPLocal = New LoteArquivoCNAB240BP(LocalBDados, usuarioVO)
      Dim _LoteArquivoCNAB240BPServidor = New LoteArquivoCNAB240BP(ServidorBDados, usuarioVO)
      _LoteArquivoCNAB240BO = New LoteArquivoCNAB240BO(_LoteArquivoCNAB240BPServidor.BDados)

      ' For "7;1;2" the parts become NrLoteArquivoCNAB240 "7", CdFebraban "1" and CdBanco "2";
      ' fewer than three parts fail on the missing index and yield False.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim NrLoteArquivoCNAB240 As String = Chave(0)
      Dim CdFebraban As String = Chave(1)
      Dim CdBanco As String = Chave(2)

      _LoteArquivoCNAB240BO = _LoteArquivoCNAB240BPLocal._obter(NrLoteArquivoCNAB240, CdFebraban, CdBanco)
      If _LoteArquivoCNAB240BO IsNot Nothing Then
        _LoteArquivoCNAB240BO.IcSincronizando = True
        ' The server BDados is assigned after the IcSincronizando flag is set and before the save,
        ' which is the only server write here.
        _LoteArquivoCNAB240BO.DefinirBDados(_LoteArquivoCNAB240BPServidor.BDados)
        _LoteArquivoCNAB240BO._salvar()
      End If
        ' If _salvar throws, this line is skipped, so the local entry survives and Retorno stays
        ' False unless one of the connection messages is rethrown.
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela LoteArquivoCNAB240", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one ManifestacaoNFe row; its key is IdDFeNSU followed by IdUsu.
  ''' </summary>
  Private Function _enviarManifestacaoNFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _ManifestacaoNFeBO As ManifestacaoNFeBO = Nothing
    Try
      Dim _ManifestacaoNFeBPLocal = New ManifestacaoNFeBP(LocalBDados, usuarioVO)
      Dim _ManifestacaoNFeBPServidor = New ManifestacaoNFeBP(ServidorBDados, usuarioVO)
      _ManifestacaoNFeBO = New ManifestacaoNFeBO(_ManifestacaoNFeBPServidor.BDados)

      ' For "120;4", IdDFeNSU is "120" and IdUsu is "4"; the order in DsChave must match the
      ' argument order of _obter.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdDFeNSU As String = Chave(0)
      Dim IdUsu As String = Chave(1)

      _ManifestacaoNFeBO = _ManifestacaoNFeBPLocal._obter(IdDFeNSU, IdUsu)
      ' When no local row matches, nothing is written to the server, yet the queue entry is still
      ' deleted below.
      If _ManifestacaoNFeBO IsNot Nothing Then
        _ManifestacaoNFeBO.IcSincronizando = True
        _ManifestacaoNFeBO.DefinirBDados(_ManifestacaoNFeBPServidor.BDados)
        _ManifestacaoNFeBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ManifestacaoNFe", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      ' Throw ex leaves the function without reaching Return, so no Boolean result exists for
      ' these two connection errors.
      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MapaResumoECF row identified by a four-part key.
  ''' </summary>
  Private Function _enviarMapaResumoECF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MapaResumoECFBO As MapaResumoECFBO = Nothing
    Try
      Dim _MapaResumoECFBPLocal = New MapaResumoECFBP(LocalBDados, usuarioVO)
      Dim _MapaResumoECFBPServidor = New MapaResumoECFBP(ServidorBDados, usuarioVO)
      _MapaResumoECFBO = New MapaResumoECFBO(_MapaResumoECFBPServidor.BDados)

      ' "A;B;C;D" yields IdECF "A", DtEmissao "B", NrReducaoZ "C" and NrCOOInicial "D". DtEmissao
      ' stays a string in whatever form it was written to DsChave, and any fifth part is ignored.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdECF As String = Chave(0)
      Dim DtEmissao As String = Chave(1)
      Dim NrReducaoZ As String = Chave(2)
      Dim NrCOOInicial As String = Chave(3)

      _MapaResumoECFBO = _MapaResumoECFBPLocal._obter(IdECF, DtEmissao, NrReducaoZ, NrCOOInicial)
      If _MapaResumoECFBO IsNot Nothing Then
        _MapaResumoECFBO.IcSincronizando = True
        _MapaResumoECFBO.DefinirBDados(_MapaResumoECFBPServidor.BDados)
        ' The save goes through the server connection set just above; a failure here skips the
        ' queue deletion.
        _MapaResumoECFBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MapaResumoECF", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      ' Only the two connection messages escape the function; all other errors end as False after
      ' being logged.
      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MapeamentoIdentificacaoRFIDAutomacao row using a three-part key of company,
  ''' automation and RFID reading.
  ''' </summary>
  Private Function _enviarMapeamentoIdentificacaoRFIDAutomacao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO = Nothing
    Try
      Dim _MapeamentoIdentificacaoRFIDAutomacaoBPLocal = New MapeamentoIdentificacaoRFIDAutomacaoBP(LocalBDados, usuarioVO)
      Dim _MapeamentoIdentificacaoRFIDAutomacaoBPServidor = New MapeamentoIdentificacaoRFIDAutomacaoBP(ServidorBDados, usuarioVO)
      _MapeamentoIdentificacaoRFIDAutomacaoBO = New MapeamentoIdentificacaoRFIDAutomacaoBO(_MapeamentoIdentificacaoRFIDAutomacaoBPServidor.BDados)

      ' For "1;5;9", IdEmpresa is "1", IdAutomacao "5" and NrLeituraRFID "9".
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdEmpresa As String = Chave(0)
      Dim IdAutomacao As String = Chave(1)
      Dim NrLeituraRFID As String = Chave(2)

      _MapeamentoIdentificacaoRFIDAutomacaoBO = _MapeamentoIdentificacaoRFIDAutomacaoBPLocal._obter(IdEmpresa, IdAutomacao, NrLeituraRFID)
      If _MapeamentoIdentificacaoRFIDAutomacaoBO IsNot Nothing Then
        _MapeamentoIdentificacaoRFIDAutomacaoBO.IcSincronizando = True
        ' The same BO instance read locally is redirected to the server before saving, so all
        ' field values come from the local row.
        _MapeamentoIdentificacaoRFIDAutomacaoBO.DefinirBDados(_MapeamentoIdentificacaoRFIDAutomacaoBPServidor.BDados)
        _MapeamentoIdentificacaoRFIDAutomacaoBO._salvar()
      End If
        ' The queue entry is identified by IdSincronizacao, not by the record key, so deleting it
        ' leaves the local record itself untouched.
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MapeamentoIdentificacaoRFIDAutomacao", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MDFe row keyed by IdEmpresa and IdMDFe.
  ''' </summary>
  Private Function _enviarMDFe(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MDFeBO As MDFeBO = Nothing
    Try
      Dim _MDFeBPLocal = New MDFeBP(LocalBDados, usuarioVO)
      Dim _MDFeBPServidor = New MDFeBP(ServidorBDados, usuarioVO)
      _MDFeBO = New MDFeBO(_MDFeBPServidor.BDados)

      ' A two-part key such as "2;31" maps to IdEmpresa "2" and IdMDFe "31"; parts after the
      ' second are ignored.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdEmpresa As String = Chave(0)
      Dim IdMDFe As String = Chave(1)

      _MDFeBO = _MDFeBPLocal._obter(IdEmpresa, IdMDFe)
      If _MDFeBO IsNot Nothing Then
        _MDFeBO.IcSincronizando = True
        _MDFeBO.DefinirBDados(_MDFeBPServidor.BDados)
        ' A save failure skips the deletion below, so the same entry is picked up again on the
        ' next run.
        _MDFeBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MDFe", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MedicaoDeTanque row; its key adds NrHoraDaMedida as a third part after company and
  ''' measurement.
  ''' </summary>
  Private Function _enviarMedicaoDeTanque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MedicaoDeTanqueBO As MedicaoDeTanqueBO = Nothing
    Try
      Dim _MedicaoDeTanqueBPLocal = New MedicaoDeTanqueBP(LocalBDados, usuarioVO)
      Dim _MedicaoDeTanqueBPServidor = New MedicaoDeTanqueBP(ServidorBDados, usuarioVO)
      _MedicaoDeTanqueBO = New MedicaoDeTanqueBO(_MedicaoDeTanqueBPServidor.BDados)

      ' For "1;8;3", IdEmpresa is "1", IdMedicaoDeTanque "8" and NrHoraDaMedida "3".
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdEmpresa As String = Chave(0)
      Dim IdMedicaoDeTanque As String = Chave(1)
      Dim NrHoraDaMedida As String = Chave(2)

      _MedicaoDeTanqueBO = _MedicaoDeTanqueBPLocal._obter(IdEmpresa, IdMedicaoDeTanque, NrHoraDaMedida)
      If _MedicaoDeTanqueBO IsNot Nothing Then
        _MedicaoDeTanqueBO.IcSincronizando = True
        _MedicaoDeTanqueBO.DefinirBDados(_MedicaoDeTanqueBPServidor.BDados)
        _MedicaoDeTanqueBO._salvar()
      End If
        ' Deletion happens even when _obter returned Nothing, which clears queue entries pointing
        ' at rows no longer present locally.
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MedicaoDeTanque", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MedidaTanque row. Unlike the other tank tables, its key has no company part:
  ''' CdTanque first, then IdMedidor.
  ''' </summary>
  Private Function _enviarMedidaTanque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MedidaTanqueBO As MedidaTanqueBO = Nothing
    Try
      Dim _MedidaTanqueBPLocal = New MedidaTanqueBP(LocalBDados, usuarioVO)
      Dim _MedidaTanqueBPServidor = New MedidaTanqueBP(ServidorBDados, usuarioVO)
      _MedidaTanqueBO = New MedidaTanqueBO(_MedidaTanqueBPServidor.BDados)

      ' For "4;2", CdTanque is "4" and IdMedidor is "2".
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim CdTanque As String = Chave(0)
      Dim IdMedidor As String = Chave(1)

      _MedidaTanqueBO = _MedidaTanqueBPLocal._obter(CdTanque, IdMedidor)
      If _MedidaTanqueBO IsNot Nothing Then
        _MedidaTanqueBO.IcSincronizando = True
        _MedidaTanqueBO.DefinirBDados(_MedidaTanqueBPServidor.BDados)
        _MedidaTanqueBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MedidaTanque", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      ' The message check runs after the event and the log write, so rethrown connection errors
      ' are still recorded once here.
      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MedidorDeTanque row keyed by IdEmpresa and IdMedidorDeTanque.
  ''' </summary>
  Private Function _enviarMedidorDeTanque(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MedidorDeTanqueBO As MedidorDeTanqueBO = Nothing
    Try
      Dim _MedidorDeTanqueBPLocal = New MedidorDeTanqueBP(LocalBDados, usuarioVO)
      Dim _MedidorDeTanqueBPServidor = New MedidorDeTanqueBP(ServidorBDados, usuarioVO)
      _MedidorDeTanqueBO = New MedidorDeTanqueBO(_MedidorDeTanqueBPServidor.BDados)

      ' "1;6" gives IdEmpresa "1" and IdMedidorDeTanque "6"; a missing second part raises an index
      ' error that ends as False.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdEmpresa As String = Chave(0)
      Dim IdMedidorDeTanque As String = Chave(1)

      _MedidorDeTanqueBO = _MedidorDeTanqueBPLocal._obter(IdEmpresa, IdMedidorDeTanque)
      If _MedidorDeTanqueBO IsNot Nothing Then
        _MedidorDeTanqueBO.IcSincronizando = True
        _MedidorDeTanqueBO.DefinirBDados(_MedidorDeTanqueBPServidor.BDados)
        _MedidorDeTanqueBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MedidorDeTanque", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        ' The entry stays queued, so a persistent non-connection error repeats on every run.
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MenuTWC row keyed by IdMenu and IdSequencia.
  ''' </summary>
  Private Function _enviarMenuTWC(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MenuTWCBO As MenuTWCBO = Nothing
    Try
      Dim _MenuTWCBPLocal = New MenuTWCBP(LocalBDados, usuarioVO)
      Dim _MenuTWCBPServidor = New MenuTWCBP(ServidorBDados, usuarioVO)
      _MenuTWCBO = New MenuTWCBO(_MenuTWCBPServidor.BDados)

      ' For "10;2", IdMenu is "10" and IdSequencia is "2".
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim IdMenu As String = Chave(0)
      Dim IdSequencia As String = Chave(1)

      _MenuTWCBO = _MenuTWCBPLocal._obter(IdMenu, IdSequencia)
      If _MenuTWCBO IsNot Nothing Then
        _MenuTWCBO.IcSincronizando = True
        _MenuTWCBO.DefinirBDados(_MenuTWCBPServidor.BDados)
        ' This write targets the server connection assigned on the line above.
        _MenuTWCBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MenuTWC", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MFDAliquotas row; its key has a single part.
  ''' </summary>
  Private Function _enviarMFDAliquotas(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MFDAliquotasBO As MFDAliquotasBO = Nothing
    Try
      Dim _MFDAliquotasBPLocal = New MFDAliquotasBP(LocalBDados, usuarioVO)
      Dim _MFDAliquotasBPServidor = New MFDAliquotasBP(ServidorBDados, usuarioVO)
      _MFDAliquotasBO = New MFDAliquotasBO(_MFDAliquotasBPServidor.BDados)

      ' With no semicolon in DsChave, Split returns one element holding the whole string, so "12"
      ' gives NrIndiceMFD "12"; anything after a semicolon is ignored.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim NrIndiceMFD As String = Chave(0)

      _MFDAliquotasBO = _MFDAliquotasBPLocal._obter(NrIndiceMFD)
      If _MFDAliquotasBO IsNot Nothing Then
        _MFDAliquotasBO.IcSincronizando = True
        _MFDAliquotasBO.DefinirBDados(_MFDAliquotasBPServidor.BDados)
        _MFDAliquotasBO._salvar()
      End If
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        ' Retorno becomes True only after the queue deletion succeeds; if that deletion throws,
        ' the Catch decides the result instead.
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDAliquotas", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function

  ''' <summary>
  ''' Sends one MFDContribuintesPorLeitMF row keyed only by CdCNPJ.
  ''' </summary>
  Private Function _enviarMFDContribuintesPorLeitMF(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim Retorno As Boolean
    Dim _MFDContribuintesPorLeitMFBO As MFDContribuintesPorLeitMFBO = Nothing
    Try
      Dim _MFDContribuintesPorLeitMFBPLocal = New MFDContribuintesPorLeitMFBP(LocalBDados, usuarioVO)
      Dim _MFDContribuintesPorLeitMFBPServidor = New MFDContribuintesPorLeitMFBP(ServidorBDados, usuarioVO)
      _MFDContribuintesPorLeitMFBO = New MFDContribuintesPorLeitMFBO(_MFDContribuintesPorLeitMFBPServidor.BDados)

      ' The single part is taken as is, so CdCNPJ is whatever text precedes the first semicolon,
      ' or the whole DsChave when there is none.
      Dim Chave() As String = Split(SincronizacaoBO.DsChave, ";")
      Dim CdCNPJ As String = Chave(0)

      _MFDContribuintesPorLeitMFBO = _MFDContribuintesPorLeitMFBPLocal._obter(CdCNPJ)
      If _MFDContribuintesPorLeitMFBO IsNot Nothing Then
        _MFDContribuintesPorLeitMFBO.IcSincronizando = True
        _MFDContribuintesPorLeitMFBO.DefinirBDados(_MFDContribuintesPorLeitMFBPServidor.BDados)
        _MFDContribuintesPorLeitMFBO._salvar()
      End If
        ' Reached only when the lookup and any save completed without throwing.
        _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
        Retorno = True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela MFDContribuintesPorLeitMF", ex.Message, Comum.Enumerador.AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)

      If ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 Then
        Throw ex
      ElseIf ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1 Then
        Throw ex
      Else
        ' A non-connection failure reports False to the caller and keeps the queue entry for a
        ' later pass.
        Retorno = False
      End If
    End Try

    Return Retorno
  End Function
End Class
