' Pushes pending synchronization entries one at a time from the local database to the server, with
' one private function per table. Each function splits the entry's DsChave on semicolons into that
' table's key fields and loads the matching row through a BP bound to LocalBDados. It then flags
' the row with IcSincronizando, rebinds it to the server's BDados, saves it there and deletes the
' local entry through _excluirSincronizacaoLocal. On failure each raises Andamento with the Erro
' status and logs the exception; two connection-loss messages rethrow, and any other failure
' returns False. The Recebimento sender also repairs a ChequeTroco failure locally before making
' that choice.
Option Compare Binary
Option Strict On
Option Explicit On
Imports BriviLio.Valor.Comum


Imports PdfiumViewer
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions
Imports MDFe.Classes
Imports FusionClass


Partial Public Class AtualizacaoBP


#Region "Eventos"

#End Region


#Region "Enviar Registro para o Servidor"


  ''' <summary>
  ''' Sends one ProdutoIntegracao row, whose DsChave holds the company id and then the CNPJ.
  ''' QtTotalDeRegistro and QtRegistroProcessado are only passed through to the Andamento event when
  ''' something fails.
  ''' </summary>
  Private Function _enviarProdutoIntegracao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoIntegracaoBO As ProdutoIntegracaoBO = Nothing
    Try
      ' The same table gets two BPs. The local one reads the row, and the server one only supplies
      ' the BDados that the row is rebound to before saving.
      Dim ProdutoIntegracaoBP As New ProdutoIntegracaoBP(LocalBDados, usuarioVO)
      Dim ProdutoIntegracaoBPServidor As New ProdutoIntegracaoBP(ServidorBDados, usuarioVO)
      ProdutoIntegracaoBO = New ProdutoIntegracaoBO(ProdutoIntegracaoBPServidor.BDados)
      ' For DsChave "3;1234" this gives Fragmento(0) = "3" and Fragmento(1) = "1234", both
      ' converted with CInt below. A key with too few parts, a non-numeric part or a number beyond
      ' Int32 range throws here or at the CInt. That exception lands in the Catch and normally
      ' returns False.
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NuCNPJ = Fragmento(1)
      ProdutoIntegracaoBO = ProdutoIntegracaoBP._obter(CInt(IdEmpresaBDs), CInt(NuCNPJ))
      ' A Nothing result means no local row matches the key. Nothing is sent, yet the entry is
      ' still deleted below and the function reports True.
      If Not ProdutoIntegracaoBO Is Nothing Then
        ProdutoIntegracaoBO.IcSincronizando = True
        ' The flag is set, then the target database is switched, then the row is saved. This order
        ' makes _salvar run against the server's BDados rather than the local one the row was
        ' loaded from.
        ProdutoIntegracaoBO.DefinirBDados(ProdutoIntegracaoBPServidor.BDados)
        ProdutoIntegracaoBO._salvar()
      End If
      ' The entry is removed only after every earlier step returned without throwing. If _salvar
      ' fails, control jumps to the Catch and the local entry is left in place.
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      ' The report carries the processed count, the total count and the exception text with status
      ' Erro, so a listener can show which record failed and where the run stood.
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoIntegracao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      ' The decision rests on substring matches against the provider's exception text. Only a
      ' closed connection, or a connection forcibly cancelled by the remote host, stops the run. A
      ' message worded any other way, including in another language, falls through to False.
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' ProdutoPermitidoCentroDeCustoCliente uses a four-part key: company id, CNPJ, program number
  ''' and product id, in that order.
  ''' </summary>
  Private Function _enviarProdutoPermitidoCentroDeCustoCliente(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoPermitidoCentroDeCustoClienteBO As ProdutoPermitidoCentroDeCustoClienteBO = Nothing
    Try
      Dim ProdutoPermitidoCentroDeCustoClienteBP As New ProdutoPermitidoCentroDeCustoClienteBP(LocalBDados, usuarioVO)
      Dim ProdutoPermitidoCentroDeCustoClienteBPServidor As New ProdutoPermitidoCentroDeCustoClienteBP(ServidorBDados, usuarioVO)
      ProdutoPermitidoCentroDeCustoClienteBO = New ProdutoPermitidoCentroDeCustoClienteBO(ProdutoPermitidoCentroDeCustoClienteBPServidor.BDados)
      ' Example: "3;1234;7;55" gives NoPrograma "7" and IdProduto "55". A key missing its fourth
      ' part raises IndexOutOfRangeException at Fragmento(3), which the Catch turns into False.
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NuCNPJ = Fragmento(1)
      Dim NoPrograma = Fragmento(2)
      Dim IdProduto = Fragmento(3)
      ProdutoPermitidoCentroDeCustoClienteBO = ProdutoPermitidoCentroDeCustoClienteBP._obter(CInt(IdEmpresaBDs), CInt(NuCNPJ), CInt(NoPrograma), CInt(IdProduto))
      If Not ProdutoPermitidoCentroDeCustoClienteBO Is Nothing Then
        ProdutoPermitidoCentroDeCustoClienteBO.IcSincronizando = True
        ProdutoPermitidoCentroDeCustoClienteBO.DefinirBDados(ProdutoPermitidoCentroDeCustoClienteBPServidor.BDados)
        ProdutoPermitidoCentroDeCustoClienteBO._salvar()
      End If
      ' This line is also reached when no local row was found, so an entry whose row no longer
      ' exists is cleared without sending anything.
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoPermitidoCentroDeCustoCliente", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' Follows the same flow with a company id, program number and product id key. This key has no
  ''' CNPJ part, so NoPrograma sits at position 1 here instead of 2.
  ''' </summary>
  Private Function _enviarProdutoProgramaFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoProgramaFidelidadeAdministradoraBO As ProdutoProgramaFidelidadeAdministradoraBO = Nothing
    Try
      Dim ProdutoProgramaFidelidadeAdministradoraBP As New ProdutoProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
      Dim ProdutoProgramaFidelidadeAdministradoraBPServidor As New ProdutoProgramaFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
      ProdutoProgramaFidelidadeAdministradoraBO = New ProdutoProgramaFidelidadeAdministradoraBO(ProdutoProgramaFidelidadeAdministradoraBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NoPrograma = Fragmento(1)
      Dim IdProduto = Fragmento(2)
      ' For "3;7;55" this calls _obter(3, 7, 55). The argument order must stay aligned with the
      ' fragment positions above.
      ProdutoProgramaFidelidadeAdministradoraBO = ProdutoProgramaFidelidadeAdministradoraBP._obter(CInt(IdEmpresaBDs), CInt(NoPrograma), CInt(IdProduto))
      If Not ProdutoProgramaFidelidadeAdministradoraBO Is Nothing Then
        ProdutoProgramaFidelidadeAdministradoraBO.IcSincronizando = True
        ProdutoProgramaFidelidadeAdministradoraBO.DefinirBDados(ProdutoProgramaFidelidadeAdministradoraBPServidor.BDados)
        ProdutoProgramaFidelidadeAdministradoraBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' ProdutoTerminal is keyed by company id and terminal id.
  ''' </summary>
  Private Function _enviarProdutoTerminal(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoTerminalBO As ProdutoTerminalBO = Nothing
    Try
      Dim ProdutoTerminalBP As New ProdutoTerminalBP(LocalBDados, usuarioVO)
      Dim ProdutoTerminalBPServidor As New ProdutoTerminalBP(ServidorBDados, usuarioVO)
      ProdutoTerminalBO = New ProdutoTerminalBO(ProdutoTerminalBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim IdTerminal = Fragmento(1)
      ' Only Fragmento(0) and Fragmento(1) are read, so any further fields present in DsChave are
      ' ignored rather than rejected.
      ProdutoTerminalBO = ProdutoTerminalBP._obter(CInt(IdEmpresaBDs), CInt(IdTerminal))
      If Not ProdutoTerminalBO Is Nothing Then
        ProdutoTerminalBO.IcSincronizando = True
        ProdutoTerminalBO.DefinirBDados(ProdutoTerminalBPServidor.BDados)
        ProdutoTerminalBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoTerminal", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' ProdutoTransferencia is keyed by company id, origin product and destination product.
  ''' </summary>
  Private Function _enviarProdutoTransferencia(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoTransferenciaBO As ProdutoTransferenciaBO = Nothing
    Try
      Dim ProdutoTransferenciaBP As New ProdutoTransferenciaBP(LocalBDados, usuarioVO)
      Dim ProdutoTransferenciaBPServidor As New ProdutoTransferenciaBP(ServidorBDados, usuarioVO)
      ProdutoTransferenciaBO = New ProdutoTransferenciaBO(ProdutoTransferenciaBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim IdProdutoOrigem = Fragmento(1)
      Dim IdProdutoDestino = Fragmento(2)
      ' For "2;10;20" this calls _obter(2, 10, 20). Swapping the two product parts in DsChave
      ' would look up a different origin/destination pair.
      ProdutoTransferenciaBO = ProdutoTransferenciaBP._obter(CInt(IdEmpresaBDs), CInt(IdProdutoOrigem), CInt(IdProdutoDestino))
      If Not ProdutoTransferenciaBO Is Nothing Then
        ProdutoTransferenciaBO.IcSincronizando = True
        ProdutoTransferenciaBO.DefinirBDados(ProdutoTransferenciaBPServidor.BDados)
        ProdutoTransferenciaBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      ' The table name in this message is the only thing that tells a listener which sender
      ' failed, since every sender reports through the same event.
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoTransferencia", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' ProdutoTransportador has no company id in its key. DsChave carries a single field, so "15"
  ''' yields _obter(15).
  ''' </summary>
  Private Function _enviarProdutoTransportador(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProdutoTransportadorBO As ProdutoTransportadorBO = Nothing
    Try
      Dim ProdutoTransportadorBP As New ProdutoTransportadorBP(LocalBDados, usuarioVO)
      Dim ProdutoTransportadorBPServidor As New ProdutoTransportadorBP(ServidorBDados, usuarioVO)
      ProdutoTransportadorBO = New ProdutoTransportadorBO(ProdutoTransportadorBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim NuTransportador = Fragmento(0)
      ' Only Fragmento(0) is used. An empty DsChave splits into one empty string, and CInt("")
      ' throws into the Catch.
      ProdutoTransportadorBO = ProdutoTransportadorBP._obter(CInt(NuTransportador))
      If Not ProdutoTransportadorBO Is Nothing Then
        ProdutoTransportadorBO.IcSincronizando = True
        ProdutoTransportadorBO.DefinirBDados(ProdutoTransportadorBPServidor.BDados)
        ProdutoTransportadorBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProdutoTransportador", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' ProgramaFidelidadeAdministradora is keyed by company id and program number.
  ''' </summary>
  Private Function _enviarProgramaFidelidadeAdministradora(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim ProgramaFidelidadeAdministradoraBO As ProgramaFidelidadeAdministradoraBO = Nothing
    Try
      Dim ProgramaFidelidadeAdministradoraBP As New ProgramaFidelidadeAdministradoraBP(LocalBDados, usuarioVO)
      Dim ProgramaFidelidadeAdministradoraBPServidor As New ProgramaFidelidadeAdministradoraBP(ServidorBDados, usuarioVO)
      ProgramaFidelidadeAdministradoraBO = New ProgramaFidelidadeAdministradoraBO(ProgramaFidelidadeAdministradoraBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NoPrograma = Fragmento(1)
      ' For "1;7" this calls _obter(1, 7).
      ProgramaFidelidadeAdministradoraBO = ProgramaFidelidadeAdministradoraBP._obter(CInt(IdEmpresaBDs), CInt(NoPrograma))
      If Not ProgramaFidelidadeAdministradoraBO Is Nothing Then
        ProgramaFidelidadeAdministradoraBO.IcSincronizando = True
        ProgramaFidelidadeAdministradoraBO.DefinirBDados(ProgramaFidelidadeAdministradoraBPServidor.BDados)
        ProgramaFidelidadeAdministradoraBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela ProgramaFidelidadeAdministradora", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' Promocao is keyed by company id and NoPromocao. For example, "1;42" calls _obter(1, 42).
  ''' </summary>
  Private Function _enviarPromocao(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim PromocaoBO As PromocaoBO = Nothing
    Try
      Dim PromocaoBP As New PromocaoBP(LocalBDados, usuarioVO)
      Dim PromocaoBPServidor As New PromocaoBP(ServidorBDados, usuarioVO)
      PromocaoBO = New PromocaoBO(PromocaoBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NoPromocao = Fragmento(1)
      PromocaoBO = PromocaoBP._obter(CInt(IdEmpresaBDs), CInt(NoPromocao))
      If Not PromocaoBO Is Nothing Then
        PromocaoBO.IcSincronizando = True
        PromocaoBO.DefinirBDados(PromocaoBPServidor.BDados)
        PromocaoBO._salvar()
      End If
      ' The local entry is deleted even when the promotion was not found locally, matching the
      ' other senders.
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Promocao", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' Recebimento adds a repair step in its Catch for failures whose message mentions
  ''' dbo.ChequeTroco, run before the usual connection test.
  ''' </summary>
  Private Function _enviarRecebimento(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim RecebimentoBO As RecebimentoBO = Nothing
    Dim RecebimentoBP As RecebimentoBP
    Dim RecebimentoBPServidor As RecebimentoBP
    Dim Fragmento As String()
    ' These locals are declared outside the Try so the Catch can still read the company id and the
    ' loaded BO. IdEmpresaBDs stays Nothing if the failure happens before the key is split.
    Dim IdEmpresaBDs As String = Nothing
    Dim NuIdentificacaoRecebimento As String
    Try
      RecebimentoBP = New RecebimentoBP(LocalBDados, usuarioVO)
      RecebimentoBPServidor = New RecebimentoBP(ServidorBDados, usuarioVO)
      RecebimentoBO = New RecebimentoBO(RecebimentoBPServidor.BDados)
      Fragmento = SincronizacaoBO.DsChave.Split(CChar(";"))
      IdEmpresaBDs = Fragmento(0)
      NuIdentificacaoRecebimento = Fragmento(1)
      ' Keyed by company id and NuIdentificacaoRecebimento. For example, "3;900" calls _obter(3,
      ' 900).
      RecebimentoBO = RecebimentoBP._obter(CInt(IdEmpresaBDs), CInt(NuIdentificacaoRecebimento))
      If Not RecebimentoBO Is Nothing Then
        RecebimentoBO.IcSincronizando = True
        RecebimentoBO.DefinirBDados(RecebimentoBPServidor.BDados)
        RecebimentoBO._salvar()
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela Recebimento", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      ' The repair runs only when the exception text names dbo.ChequeTroco and a BO object exists.
      If ex.Message.IndexOf("dbo.ChequeTroco") > -1 Then
        If Not RecebimentoBO Is Nothing Then
          ' The current bank-entry number is kept so it can be put back once the local rows have
          ' been rewritten.
          Dim NoLanCcBancaria As Integer = RecebimentoBO.NoLanCcBancaria
          RecebimentoBO.NoLanCcBancaria = 0
          RecebimentoBO.IcSincronizando = True
          ' Unlike the normal path, this save targets LocalBDados. The Recebimento row is written
          ' locally with NoLanCcBancaria cleared to 0 and IcSincronizando set.
          RecebimentoBO.DefinirBDados(LocalBDados)
          RecebimentoBO._salvar()
          Dim ChequeTrocoBP As New ChequeTrocoBP(LocalBDados, usuarioVO)
          ' The cheque row is looked up locally by the key's company id and the saved number. For
          ' example, key "3;900" with NoLanCcBancaria 512 gives _obter(3, 512). The row is resaved
          ' locally only when found.
          Dim ChequeTrocoBO As ChequeTrocoBO = ChequeTrocoBP._obter(CInt(IdEmpresaBDs), NoLanCcBancaria)
          If Not ChequeTrocoBO Is Nothing Then
            ChequeTrocoBO.IcSincronizando = True
            ChequeTrocoBO.DefinirBDados(LocalBDados)
            ChequeTrocoBO._salvar()
          End If
          ' Restoring the number and calling _alterar happens after the cheque row is written, so
          ' the local Recebimento ends with its original NoLanCcBancaria. Any exception during
          ' this repair leaves the Catch at once and skips the choice below.
          RecebimentoBO.NoLanCcBancaria = NoLanCcBancaria
          RecebimentoBO._alterar()
        End If
      End If
      ' The repair does not change the outcome. Unless the message is one of the two connection
      ' texts, the function still returns False and the sync entry is kept.
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' RecebimentoCupom uses a five-part key: company id, IdLote, NoEstacao, NuCupom and
  ''' NuDocumentoVinculado.
  ''' </summary>
  Private Function _enviarRecebimentoCupom(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim RecebimentoCupomBO As RecebimentoCupomBO = Nothing
    Try
      Dim RecebimentoCupomBP As New RecebimentoCupomBP(LocalBDados, usuarioVO)
      Dim RecebimentoCupomBPServidor As New RecebimentoCupomBP(ServidorBDados, usuarioVO)
      RecebimentoCupomBO = New RecebimentoCupomBO(RecebimentoCupomBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim IdLote = Fragmento(1)
      Dim NoEstacao = Fragmento(2)
      Dim NuCupom = Fragmento(3)
      Dim NuDocumentoVinculado = Fragmento(4)
      ' IdLote goes through CDate, so it must be a date string the current culture can parse.
      ' NuCupom goes through CByte, so only 0 to 255 converts; a value of 300 throws
      ' OverflowException into the Catch.
      RecebimentoCupomBO = RecebimentoCupomBP._obter(CInt(IdEmpresaBDs), CDate(IdLote), CInt(NoEstacao), CByte(NuCupom), CInt(NuDocumentoVinculado))
      If Not RecebimentoCupomBO Is Nothing Then
        RecebimentoCupomBO.IcSincronizando = True
        RecebimentoCupomBO.DefinirBDados(RecebimentoCupomBPServidor.BDados)
        ' Unlike every other sender here, this save is called with an explicit False argument.
        RecebimentoCupomBO._salvar(False)
      End If
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoCupom", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

  ''' <summary>
  ''' RecebimentoDeReceita is keyed by company id, CNPJ and receipt number.
  ''' </summary>
  Private Function _enviarRecebimentoDeReceita(ByVal SincronizacaoBO As SincronizacaoBO, ByVal QtTotalDeRegistro As Integer, ByVal QtRegistroProcessado As Integer) As Boolean
    Dim RecebimentoDeReceitaBO As RecebimentoDeReceitaBO = Nothing
    Try
      Dim RecebimentoDeReceitaBP As New RecebimentoDeReceitaBP(LocalBDados, usuarioVO)
      Dim RecebimentoDeReceitaBPServidor As New RecebimentoDeReceitaBP(ServidorBDados, usuarioVO)
      RecebimentoDeReceitaBO = New RecebimentoDeReceitaBO(RecebimentoDeReceitaBPServidor.BDados)
      Dim Fragmento As String() = SincronizacaoBO.DsChave.Split(CChar(";"))
      Dim IdEmpresaBDs = Fragmento(0)
      Dim NuCNPJ = Fragmento(1)
      Dim NoRecebimentoDeReceita = Fragmento(2)
      ' For "3;1234;8" this calls _obter(3, 1234, 8).
      RecebimentoDeReceitaBO = RecebimentoDeReceitaBP._obter(CInt(IdEmpresaBDs), CInt(NuCNPJ), CInt(NoRecebimentoDeReceita))
      If Not RecebimentoDeReceitaBO Is Nothing Then
        RecebimentoDeReceitaBO.IcSincronizando = True
        RecebimentoDeReceitaBO.DefinirBDados(RecebimentoDeReceitaBPServidor.BDados)
        RecebimentoDeReceitaBO._salvar()
      End If
      ' As in the other senders, reaching this line means either the server save finished without
      ' throwing or no local row existed.
      _excluirSincronizacaoLocal(SincronizacaoBO.IdSincronizacao)
      Return True
    Catch ex As Exception
      RaiseEvent Andamento(QtRegistroProcessado, "Enviando para Servidor da Tabela RecebimentoDeReceita", ex.Message, AndamentoProcessamento.Erro, QtTotalDeRegistro)
      LogErrosEmTxt.Escrever("Sincronizacao", ex.Message, ex)
      If (ex.Message.IndexOf("O estado atual da conexão é fechada.") <> -1 OrElse ex.Message.IndexOf("(provider: TCP Provider, error: 0 - Foi forçado o cancelamento de uma conexão existente pelo host remoto.)") <> -1) Then
        ' tem erro na conexão não continua sincronizando
        Throw ex
      Else
        'trata erro e continua sincronizando
        Return False
      End If
    End Try
  End Function

#End Region

End Class
