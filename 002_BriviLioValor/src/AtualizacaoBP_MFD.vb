' Applies deletions received through synchronization to the local database, with one private
' function per table. Each function splits the semicolon-separated DsChave of a SincronizacaoBO
' into key fields and passes them to the table's BP lookup, _obter. If a record is found, the
' function reloads it and deletes it with IcSincronizando set, then calls
' _excluirSincronizacaoServidor for the entry. All functions share the class fields LocalBDados
' and usuarioVO. They return True when the record was deleted or not found, and False after any
' exception, which is reported through the Andamento event and the text error log.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.FuncoesJson
Imports Newtonsoft.Json
Imports System.Threading.Thread

Partial Public Class AtualizacaoBP

#Region "AutoGerarBP"
#Region "Eventos"

#End Region

#Region "BP - MFDLeiturasX_ReducoesZ"

  ''' <summary>
  ''' Deletes the local MFDLeiturasX_ReducoesZ record named by a sync entry, keyed by one field,
  ''' DtMov. It returns True both when the record was deleted and when none was found. It returns
  ''' False after any exception; the sync entry then stays in place, because the throw skips the
  ''' server call below.
  ''' </summary>
  Private Function _excluirMFDLeiturasX_ReducoesZLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDLeiturasX_ReducoesZBP As New MFDLeiturasX_ReducoesZBP(LocalBDados, usuarioVO)
      ' This new instance is replaced by whatever _obter returns a few lines down, so only the BP
      ' lookup decides which record is deleted.
      Dim oMFDLeiturasX_ReducoesZBO As New MFDLeiturasX_ReducoesZBO(LocalBDados)
      ' DsChave carries the key fields joined by ";" in the order _obter takes them. Split always
      ' yields at least one element, so data(0) exists even without a separator. Any parts beyond
      ' the first are ignored here.
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim DtMov As String
      DtMov = data(0)
      oMFDLeiturasX_ReducoesZBO = oMFDLeiturasX_ReducoesZBP._obter(DtMov)
      ' _obter gives Nothing when no local row matches; that is not treated as an error, and the
      ' function still clears the sync entry and returns True.
      If oMFDLeiturasX_ReducoesZBO IsNot Nothing Then
        With oMFDLeiturasX_ReducoesZBO
          ' The fetched object is bound to LocalBDados before _consultar reloads it, so the reload
          ' and the deletion both run against the local database.
          .DefinirBDados(LocalBDados)
          ._consultar()
          ' The flag is set after the reload and immediately before _excluir, so the deletion is
          ' the call that runs with the object marked as a synchronization action.
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      ' This runs whether a record was deleted or was already absent, so a pending entry for a
      ' missing record is still cleared. It is skipped only when an earlier step threw.
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      ' The counters come from the caller and are used only in this event, so the reported
      ' position is whatever the caller's loop had reached. RaiseEvent runs the handlers
      ' synchronously, before the error is written to the log.
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDLeiturasX_ReducoesZ", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      ' The full exception, not just its message, goes to the "Sincronizacao" text log, so the
      ' stack trace survives even though the caller only sees False.
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDItensPorCupom"

  ''' <summary>
  ''' Same flow as the other deletions, keyed by two fields. For example, DsChave "3;1502" gives
  ''' IdECF "3" and NumCupomFiscal "1502".
  ''' </summary>
  Private Function _excluirMFDItensPorCupomLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDItensPorCupomBP As New MFDItensPorCupomBP(LocalBDados, usuarioVO)
      Dim oMFDItensPorCupomBO As New MFDItensPorCupomBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim IdECF As String
      Dim NumCupomFiscal As String
      IdECF = data(0)
      ' A key with no ";" makes data(1) throw IndexOutOfRangeException. The Catch turns that into
      ' an Erro event and False, and the sync entry is kept.
      NumCupomFiscal = data(1)
      oMFDItensPorCupomBO = oMFDItensPorCupomBP._obter(IdECF, NumCupomFiscal)
      If oMFDItensPorCupomBO IsNot Nothing Then
        With oMFDItensPorCupomBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      ' A missing cupom row still leads here, so the entry is cleared and True is returned.
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDItensPorCupom", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDItensCadastrados"

  ''' <summary>
  ''' Deletes a local MFDItensCadastrados record keyed only by CodProduto, taken from the first
  ''' DsChave part.
  ''' </summary>
  Private Function _excluirMFDItensCadastradosLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDItensCadastradosBP As New MFDItensCadastradosBP(LocalBDados, usuarioVO)
      Dim oMFDItensCadastradosBO As New MFDItensCadastradosBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim CodProduto As String
      CodProduto = data(0)
      ' The lookup gets the product code as the raw string from DsChave, with no trimming or
      ' conversion.
      oMFDItensCadastradosBO = oMFDItensCadastradosBP._obter(CodProduto)
      If oMFDItensCadastradosBO IsNot Nothing Then
        With oMFDItensCadastradosBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDItensCadastrados", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDIdentidadeECF"

  ''' <summary>
  ''' Deletes the local MFDIdentidadeECF record for the ECF id held in the first DsChave part.
  ''' </summary>
  Private Function _excluirMFDIdentidadeECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDIdentidadeECFBP As New MFDIdentidadeECFBP(LocalBDados, usuarioVO)
      Dim oMFDIdentidadeECFBO As New MFDIdentidadeECFBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim IdECF As String
      IdECF = data(0)
      oMFDIdentidadeECFBO = oMFDIdentidadeECFBP._obter(IdECF)
      If oMFDIdentidadeECFBO IsNot Nothing Then
        With oMFDIdentidadeECFBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDIdentidadeECF", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDCuponsFiscais"

  ''' <summary>
  ''' Deletes a local MFDCuponsFiscais record. Although a cupom is looked up by IdECF alone here,
  ''' _obter returns a single BO, so at most one record is deleted per sync entry.
  ''' </summary>
  Private Function _excluirMFDCuponsFiscaisLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDCuponsFiscaisBP As New MFDCuponsFiscaisBP(LocalBDados, usuarioVO)
      Dim oMFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim IdECF As String
      IdECF = data(0)
      ' Only data(0) is passed to _obter, so extra key parts in DsChave have no effect on which
      ' cupom is removed.
      oMFDCuponsFiscaisBO = oMFDCuponsFiscaisBP._obter(IdECF)
      If oMFDCuponsFiscaisBO IsNot Nothing Then
        With oMFDCuponsFiscaisBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDCuponsFiscais", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDContribuintesPorLeitMF"

  ''' <summary>
  ''' Deletes the local MFDContribuintesPorLeitMF record keyed by the CNPJ string in the first
  ''' DsChave part, passed exactly as received.
  ''' </summary>
  Private Function _excluirMFDContribuintesPorLeitMFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDContribuintesPorLeitMFBP As New MFDContribuintesPorLeitMFBP(LocalBDados, usuarioVO)
      Dim oMFDContribuintesPorLeitMFBO As New MFDContribuintesPorLeitMFBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim CNPJ As String
      CNPJ = data(0)
      oMFDContribuintesPorLeitMFBO = oMFDContribuintesPorLeitMFBP._obter(CNPJ)
      If oMFDContribuintesPorLeitMFBO IsNot Nothing Then
        With oMFDContribuintesPorLeitMFBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDContribuintesPorLeitMF", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MFDAliquotas"

  ''' <summary>
  ''' Deletes a local MFDAliquotas record by its Id. The Id stays a String, so DsChave "7" is passed
  ''' to _obter as "7".
  ''' </summary>
  Private Function _excluirMFDAliquotasLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMFDAliquotasBP As New MFDAliquotasBP(LocalBDados, usuarioVO)
      Dim oMFDAliquotasBO As New MFDAliquotasBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim Id As String
      Id = data(0)
      oMFDAliquotasBO = oMFDAliquotasBP._obter(Id)
      If oMFDAliquotasBO IsNot Nothing Then
        With oMFDAliquotasBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MFDAliquotas", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MenuTWC"

  ''' <summary>
  ''' Deletes a local MenuTWC record keyed by COO and NumSubItem. For example, DsChave "000123;2"
  ''' gives COO "000123" and NumSubItem "2", passed as strings, so leading zeros are kept.
  ''' </summary>
  Private Function _excluirMenuTWCLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMenuTWCBP As New MenuTWCBP(LocalBDados, usuarioVO)
      Dim oMenuTWCBO As New MenuTWCBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim COO As String
      Dim NumSubItem As String
      COO = data(0)
      ' Fewer than two parts throws here, before any lookup or deletion, and the function returns
      ' False.
      NumSubItem = data(1)
      oMenuTWCBO = oMenuTWCBP._obter(COO, NumSubItem)
      If oMenuTWCBO IsNot Nothing Then
        With oMenuTWCBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MenuTWC", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MedidorDeTanque"

  ''' <summary>
  ''' Deletes a local MedidorDeTanque record keyed by IdECF and CodigoTanque, in that order within
  ''' DsChave.
  ''' </summary>
  Private Function _excluirMedidorDeTanqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMedidorDeTanqueBP As New MedidorDeTanqueBP(LocalBDados, usuarioVO)
      Dim oMedidorDeTanqueBO As New MedidorDeTanqueBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim IdECF As String
      Dim CodigoTanque As String
      IdECF = data(0)
      CodigoTanque = data(1)
      ' The argument order must match the order of the parts in DsChave; swapping them would look
      ' up a different tank.
      oMedidorDeTanqueBO = oMedidorDeTanqueBP._obter(IdECF, CodigoTanque)
      If oMedidorDeTanqueBO IsNot Nothing Then
        With oMedidorDeTanqueBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MedidorDeTanque", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MedidaTanque"

  ''' <summary>
  ''' Deletes a local MedidaTanque record keyed by NumLMF followed by NumCodigoMedidaTanq.
  ''' </summary>
  Private Function _excluirMedidaTanqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMedidaTanqueBP As New MedidaTanqueBP(LocalBDados, usuarioVO)
      Dim oMedidaTanqueBO As New MedidaTanqueBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim NumLMF As String
      Dim NumCodigoMedidaTanq As String
      NumLMF = data(0)
      NumCodigoMedidaTanq = data(1)
      oMedidaTanqueBO = oMedidaTanqueBP._obter(NumLMF, NumCodigoMedidaTanq)
      If oMedidaTanqueBO IsNot Nothing Then
        With oMedidaTanqueBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MedidaTanque", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MedicaoDeTanque"

  ''' <summary>
  ''' Deletes a local MedicaoDeTanque record using a three-part key: medida code, medidor code and
  ''' reading date. For example, "5;9;x" gives data(0) "5", data(1) "9" and data(2) "x".
  ''' </summary>
  Private Function _excluirMedicaoDeTanqueLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMedicaoDeTanqueBP As New MedicaoDeTanqueBP(LocalBDados, usuarioVO)
      Dim oMedicaoDeTanqueBO As New MedicaoDeTanqueBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim NumCodigoMedidaTanqueLMF As String
      Dim NumCodigoMedidorDeTanque As String
      Dim DtLeituraMedicaoMF As String
      NumCodigoMedidaTanqueLMF = data(0)
      NumCodigoMedidorDeTanque = data(1)
      ' The date part is passed as text without parsing, so its format must be one that _obter
      ' accepts. With only two parts, this index throws and the function returns False.
      DtLeituraMedicaoMF = data(2)
      oMedicaoDeTanqueBO = oMedicaoDeTanqueBP._obter(NumCodigoMedidaTanqueLMF, NumCodigoMedidorDeTanque, DtLeituraMedicaoMF)
      If oMedicaoDeTanqueBO IsNot Nothing Then
        With oMedicaoDeTanqueBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MedicaoDeTanque", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MDFe"

  ''' <summary>
  ''' Deletes a local MDFe record keyed by its origin code and series, the first and second DsChave
  ''' parts.
  ''' </summary>
  Private Function _excluirMDFeLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMDFeBP As New MDFeBP(LocalBDados, usuarioVO)
      Dim oMDFeBO As New MDFeBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim MdfeOrigemCod As String
      Dim MdfeOrigemSerie As String
      MdfeOrigemCod = data(0)
      MdfeOrigemSerie = data(1)
      oMDFeBO = oMDFeBP._obter(MdfeOrigemCod, MdfeOrigemSerie)
      If oMDFeBO IsNot Nothing Then
        With oMDFeBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MDFe", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MapeamentoIdentificacaoRFIDAutomacao"

  ''' <summary>
  ''' Deletes a local MapeamentoIdentificacaoRFIDAutomacao record using a three-part key: external
  ''' code, external automator code and identification tag.
  ''' </summary>
  Private Function _excluirMapeamentoIdentificacaoRFIDAutomacaoLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMapeamentoIdentificacaoRFIDAutomacaoBP As New MapeamentoIdentificacaoRFIDAutomacaoBP(LocalBDados, usuarioVO)
      Dim oMapeamentoIdentificacaoRFIDAutomacaoBO As New MapeamentoIdentificacaoRFIDAutomacaoBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim NumCodigoExterno As String
      Dim NumCodigoAutomatizadorExterno As String
      Dim NumTagIdentificacao As String
      NumCodigoExterno = data(0)
      NumCodigoAutomatizadorExterno = data(1)
      ' All three parts are required. A DsChave such as "1;2" throws on data(2) before the lookup,
      ' so nothing is deleted and the function returns False.
      NumTagIdentificacao = data(2)
      oMapeamentoIdentificacaoRFIDAutomacaoBO = oMapeamentoIdentificacaoRFIDAutomacaoBP._obter(NumCodigoExterno, NumCodigoAutomatizadorExterno, NumTagIdentificacao)
      If oMapeamentoIdentificacaoRFIDAutomacaoBO IsNot Nothing Then
        With oMapeamentoIdentificacaoRFIDAutomacaoBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MapeamentoIdentificacaoRFIDAutomacao", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#Region "BP - MapaResumoECF"

  ''' <summary>
  ''' Deletes a local MapaResumoECF record using the longest key in this group, four parts: IdEcf,
  ''' DtMov, RedZCont and Indice. For example, "1;d;40;3" gives IdEcf "1", DtMov "d", RedZCont "40"
  ''' and Indice "3".
  ''' </summary>
  Private Function _excluirMapaResumoECFLocal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Try
      Dim oMapaResumoECFBP As New MapaResumoECFBP(LocalBDados, usuarioVO)
      Dim oMapaResumoECFBO As New MapaResumoECFBO(LocalBDados)
      Dim data() = SincronizacaoBO.DsChave.Split(";")
      Dim IdEcf As String
      Dim DtMov As String
      Dim RedZCont As String
      Dim Indice As String
      IdEcf = data(0)
      DtMov = data(1)
      RedZCont = data(2)
      ' Missing parts throw at the first absent index, so a three-part DsChave fails here after
      ' the first three variables are set. Nothing is deleted and the function returns False.
      Indice = data(3)
      oMapaResumoECFBO = oMapaResumoECFBP._obter(IdEcf, DtMov, RedZCont, Indice)
      If oMapaResumoECFBO IsNot Nothing Then
        With oMapaResumoECFBO
          .DefinirBDados(LocalBDados)
          ._consultar()
          .IcSincronizando = True
          ._excluir()
        End With
      End If
      ' As in every function here, this server-side removal happens only after the local step
      ' finishes without an exception.
      _excluirSincronizacaoServidor(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Exclusão Local da Tabela MapaResumoECF", ex.Message,
                           AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      Return False
    End Try
  End Function

#End Region

#End Region

End Class
