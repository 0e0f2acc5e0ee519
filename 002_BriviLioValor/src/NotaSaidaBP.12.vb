' Business rules for outgoing fiscal notes. Each public method opens the shared BDados connection,
' hands the work to a private helper or to the INotaSaidaDAL from FabricaDeDados, and closes the
' connection in Finally even when the call throws. The private _enviarParaSefaz works through a
' list of notes, reloading each one into a single reused NotaSaidaBO. For each note it chooses
' between online sending, resending with a stored key, and offline saving, depending on the note
' type and the computer's current mode. Known connection failures switch this computer to offline
' emission and, for one client id, replace the failed note with a newly created one. The remaining
' private helpers mostly wrap one DAL call and expect their caller to have opened the connection
' already.
Imports FirebirdSql.Data.FirebirdClient
Imports DFe.Classes.Flags
Imports DFe.Classes
Imports System.Drawing.Printing
Imports System.Threading
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports DFe.Utils
Imports BriviLio.Valor.CTe
Imports BriviLio.Valor.NFe
Imports System.Xml
Imports System.Net.Security
Imports System.Xml.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports DFe.Classes.Entidades
Imports System.ServiceModel.Security
Partial Public Class NotaSaidaBP


#Region "  Métodos Públicos  "

    ''' <summary>
    ''' Builds one NotaSaidaBO per returned row, filling only note number, issue date, haver code,
    ''' value and date, receipt number and client name. A NULL column becomes 0, Nothing or an empty
    ''' string, so CInt/CDate/CDec never see DBNull. The permission check runs after the connection
    ''' opens, so the Finally still closes it when access is denied. No rows gives an empty list,
    ''' not Nothing.
    ''' </summary>
    Public Function ObterHaverEmitidoParaImpressao(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As List(Of NotaSaidaBO)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim readerNotaSaida As System.Data.Common.DbDataReader = Nothing
        Dim RetorList As New List(Of NotaSaidaBO)
        Try
            BDados.AbrirConexao()


            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            readerNotaSaida = _NotaSaidaDAL._obterHaverEmitidoParaImpressao(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            Do While readerNotaSaida.Read

                ' Each BO is constructed with the shared BDados instead of one of its own.
                Dim reg As New NotaSaidaBO(BDados)
                With reg
                    If Not readerNotaSaida.Item("No_Nota") Is DBNull.Value Then
                        .NoNota = CInt(readerNotaSaida.Item("No_Nota"))
                    Else
                        .NoNota = 0
                    End If

                    If Not readerNotaSaida.Item("Dt_Emissao") Is DBNull.Value Then
                        .dtEmissao = CDate(readerNotaSaida.Item("Dt_Emissao"))
                    Else
                        ' Nothing for a Date is its default value, 01/01/0001 00:00, so callers
                        ' cannot tell a NULL date from that default.
                        .dtEmissao = Nothing
                    End If

                    If Not readerNotaSaida.Item("Cd_Haver") Is DBNull.Value Then
                        .CdHaver = CInt(readerNotaSaida.Item("Cd_Haver"))
                    Else
                        .CdHaver = 0
                    End If

                    If Not readerNotaSaida.Item("Vl_Haver") Is DBNull.Value Then
                        .VlHaver = CDec(readerNotaSaida.Item("Vl_Haver"))
                    Else
                        .VlHaver = 0
                    End If

                    If Not readerNotaSaida.Item("Dt_Haver") Is DBNull.Value Then
                        .DtHaver = CDate(readerNotaSaida.Item("Dt_Haver"))
                    Else
                        .DtHaver = Nothing
                    End If

                    If Not readerNotaSaida.Item("No_RecebimentoEmitido") Is DBNull.Value Then
                        .NoRecebimentoEmitido = CInt(readerNotaSaida.Item("No_RecebimentoEmitido"))
                    Else
                        .NoRecebimentoEmitido = 0
                    End If

                    If Not readerNotaSaida.Item("Nm_Cliente") Is DBNull.Value Then
                        ' The Nm_Cliente column is stored in NmPessoa.
                        .NmPessoa = CStr(readerNotaSaida.Item("Nm_Cliente"))
                    Else
                        .NmPessoa = String.Empty
                    End If

                End With

                RetorList.Add(reg)
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Runs on success, on the permission error and on a failed read. The reader is closed
            ' only if the DAL actually returned one.
            BDados.FecharConexao()
            If Not readerNotaSaida Is Nothing Then
                readerNotaSaida.Close()
            End If

        End Try

        Return RetorList
    End Function

    ''' <summary>
    ''' The public wrappers below all follow the same pattern: open BDados, delegate, and close in
    ''' Finally. The connection is released whether the helper returns or throws, and the exception
    ''' still reaches the caller.
    ''' </summary>
    Public Function ObterVlPermitidoPorNota(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Decimal
        Try
            BDados.AbrirConexao()
            Return _obterVlPermitidoPorNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function HouveAcumuloCashbackBeblue(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Boolean
        Try
            BDados.AbrirConexao()
            Return _houveAcumuloCashbackBeblue(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function VerificaSePodeIncluirItemNaNota(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Boolean
        Try
            BDados.AbrirConexao()
            ' The helper reads the class's BDados field, so it runs on the connection opened just
            ' above.
            Return _verificaSePodeIncluirItemNaNota(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The Catch of _enviarParaSefaz also calls this public form. It returns the number of the
    ''' replacement note created by the helper.
    ''' </summary>
    Public Function RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer
        Try
            BDados.AbrirConexao()
            Return _recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(CdPessoaUsuaria, CdTipoNF, NoNota)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the DAL's integer unchanged. The computer's serial and name are passed along with
    ''' the note key.
    ''' </summary>
    Public Function ConsultaSeExisteVendaPentende(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer,
                                                  ByVal NoNota As Integer, ByVal DsSerieComputador As String,
                                                  ByVal NmComputador As String) As Integer
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim readerNotaSaida As System.Data.Common.DbDataReader = Nothing
        Dim List As New List(Of ItemNotaSaidaBO)
        Try
            BDados.AbrirConexao()

            Return _NotaSaidaDAL._consultaSeExisteVendaPentende(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, DsSerieComputador, NmComputador)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function RecebimentosETrocoNfce(ByVal CdPessoaUsuaria As Integer, ByVal CdCaixa As Integer) As List(Of NotaSaidaBO)
        Try
            BDados.AbrirConexao()
            Return _recebimentosETrocoNfce(CdPessoaUsuaria, CdCaixa)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ConsultarDataUltimaNotaEmitida(ByVal CdPessoaUsuaria As Integer) As Date
        Try
            BDados.AbrirConexao()
            Return _consultarDataUltimaNotaEmitida(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "  Métodos Privados  "

    ''' <summary>
    ''' Sends every note in NoNotaList; its items must be NotaFiscalVO or the For Each cast fails.
    ''' Returns False if any per-note send reported False, but keeps processing the rest of the list
    ''' in that case. An exception ends the loop. For the recognised connection failures, offline
    ''' mode is set, and only when Contexto.IdClienteBD is 197 the method fills NoNotaSubstituta and
    ''' returns normally. Any other exception is rethrown.
    ''' </summary>
    Private Function _enviarParaSefaz(ByVal NoNotaList As ArrayList, ByRef NoNotaSubstituta As Integer) As Boolean
        Dim NotaSaida As New NotaSaidaBO(BDados)
        Dim RetornoRetorno As Boolean = True
        Dim RetornoRetornoOffLine As Boolean = True
        Dim DtInicio As Date = Nothing
        ' The controller task runs before any sending. Its errors are caught and logged inside
        ' that method, so they do not stop transmission.
        RodarProcessoDoControlador()

        ' Number of seconds one send may take before this machine is switched offline. A stored 0
        ' falls back to 50.
        Dim TempoParaEntrarEmOffLine As Integer = _ComputadorBP()._obterTempoParaEntrarOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
        If TempoParaEntrarEmOffLine = 0 Then
            TempoParaEntrarEmOffLine = 50
        End If
        Try
            For Each No_NotaTemp As NotaFiscalVO In NoNotaList
                With NotaSaida
                    ' The same BO is reused for every note. Limpar clears the previous note's
                    ' fields before the new key is set and _consultar reloads the note.
                    .Limpar()
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdTipoNF = No_NotaTemp.CdTipoNF
                    .NoNota = No_NotaTemp.NoNota
                    ._consultar()

                    ' A note with no person (0) is left alone. Otherwise, if CdPessoa differs from
                    ' CdDestinatario, the recipient is updated from CdPessoa before sending.
                    If .CdPessoa > 0 Then
                        If .CdPessoa <> .CdDestinatario Then
                            ._atualizarDestinatarioComValorQueEstaEmCdPessoa(.CdPessoaUsuaria, .CdTipoNF, .NoNota)
                        End If
                    End If

                    ' Only the NFC-e type checks this machine's online/offline mode. Every other
                    ' note type goes straight to the online send in the outer Else.
                    If .CdTipoNF = Enumerador.TipoNF.NFCeEmissaoPropria Then
                        ' Sale types 21 and above get the TEF receipt correction before any
                        ' sending.
                        If .CdTipoVenda >= 21 Then
                            ._corrigirErroRecebimentoTEFQueEstaComo197()
                        End If

                        ' True leads to transmission. False saves the note through the offline
                        ' routine instead.
                        If _ComputadorBP().VerificarSeComputadorVaiFazerNotaOnLineOuOffLine(.CdPessoaUsuaria, My.Computer.Name,
                                                                               Computador.ObterNumeroDoSerieHd("C"),
                                                                               Date.Now) Then

                            ' A note whose transmission deadline is not the default date is resent
                            ' with its stored key and status. Any other note is sent as a new
                            ' online note.
                            If Not .DtLimiteTransmissaoNf = Nothing Then
                                ' DtInicio is stamped just before each send, so the elapsed-time
                                ' check below measures that send alone.
                                DtInicio = Date.Now
                                RetornoRetornoOffLine = ._enviarParaSefazOffLine(.DsChaveNfe, .NoStatusNFe)
                            Else
                                DtInicio = Date.Now
                                RetornoRetornoOffLine = ._enviarParaSefaz(True)
                            End If

                        Else
                            RetornoRetornoOffLine = ._salvarNFCeOffLine()
                        End If

                    Else
                        DtInicio = Date.Now
                        RetornoRetornoOffLine = ._enviarParaSefaz(True)
                    End If

                    ' Only a False result is copied. Once any note fails, RetornoRetorno stays
                    ' False for the rest of the loop.
                    If Not RetornoRetornoOffLine Then
                        RetornoRetorno = RetornoRetornoOffLine
                    End If

                    'SE der o retorno false é pq o computador ficou 50 seg sem usar o sefaz online, então entra em offline
                    If DateDiff(DateInterval.Second, DtInicio, Date.Now) > TempoParaEntrarEmOffLine Then
                        ' The comparison is strict. With the default of 50, a send that took 51
                        ' seconds switches this machine (identified by name and drive C serial) to
                        ' offline emission, while one that took 50 does not. The current note's
                        ' result is kept either way.
                        _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                    End If

                    ' Waits one second between notes, then raises ProcessandoNotaDeSaida once for
                    ' each processed note.
                    Thread.Sleep(1000)
                    'SL-4737
                    RaiseEvent ProcessandoNotaDeSaida()

                End With
            Next
        Catch ex As Exception

            ' Every recognised failure below is handled the same way. First, offline emission is
            ' set for this machine. Then, for client id 197, a replacement note is created from
            ' the key still set on NotaSaida, which is the note being processed when the error
            ' occurred. Any other client gets the exception rethrown. Matching is on message text,
            ' partly by substring and partly by exact equality, so a reworded message falls
            ' through to the final Throw.
            If ex.Message.IndexOf("extremidade em escuta") <> -1 Then
                'não conseguiu conectar ao serviço
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                ' After the replacement is created, notes later in NoNotaList are not processed in
                ' this call. The method returns RetornoRetorno as accumulated so far.
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If
            ElseIf ex.Message = "O serviço da Sefaz não esta respondendo 'O sistema vai entrar em contingência'" Then
                'não conseguiu conectar ao serviço
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If
            ElseIf ex.Message = "Erro de conexão com a internet 'O sistema vai entrar em contingência'" Then
                'não conseguiu conectar ao serviço
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If
            ElseIf ex.Message = "Unable to connect to the remote server" OrElse ex.Message = "The request failed with HTTP status 503: Service Temporarily Unavailable" OrElse ex.Message = "The operation has timed out" Then
                'não conseguiu conectar ao serviço
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                ' These three English messages are compared exactly, so a message with extra
                ' detail appended would not match.
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If
            ElseIf ex.Message.IndexOf("Erro de Timeout") <> -1 OrElse ex.Message.IndexOf("atingiu o tempo limite") <> -1 Then
                'não conseguiu conectar ao serviço
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                ' Substring matching catches either timeout wording wherever it appears in the
                ' message.
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If
            ElseIf Not ex.InnerException Is Nothing AndAlso ex.InnerException.Message = "A conexão subjacente estava fechada: Erro inesperado em um envio." Then
                'não conseguiu conectar ao serviço, ou o URL esta errado no endereço do QRCode
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                ' This branch and the next read InnerException only after checking it is not
                ' Nothing. The next one uses GetBaseException to reach the innermost cause.
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If

            ElseIf Not ex.InnerException Is Nothing AndAlso ex.InnerException.GetBaseException.Message = "Foi forçado o cancelamento de uma conexão existente pelo host remoto" Then
                'não conseguiu conectar ao serviço, ou o URL esta errado no endereço do QRCode
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If

            ElseIf ex.Message Is Nothing = False AndAlso ex.Message = "Nenhum elemento inicial correspondente está aberto." Then
                'não conseguiu conectar ao serviço, ou o URL esta errado no endereço do QRCode
                _ComputadorBP()._colocarEmissaoNfceEmOffLine(Contexto.CdPessoaUsuaria, My.Computer.Name, Computador.ObterNumeroDoSerieHd("C"))
                If Contexto.IdClienteBD = 197 Then
                    NoNotaSubstituta = Me.RecriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(NotaSaida.CdPessoaUsuaria, NotaSaida.CdTipoNF, NotaSaida.NoNota)
                Else
                    Throw ex
                End If

            Else

                ' Any other failure, such as a database or validation error, is rethrown without
                ' switching the machine offline.
                Throw ex

            End If


        End Try

        Return RetornoRetorno
    End Function


    ''' <summary>
    ''' Runs the database task query through ParametroBP, but only when the machine has internet and
    ''' the back-off date DtEsperarParaConsultarServidorBriviLio has passed. A timeout message
    ''' pushes that date 30 minutes ahead; for example, a timeout at 10:00 skips the query until
    ''' 10:30. Every error is written to the LogControlador log and swallowed.
    ''' </summary>
    Private Sub RodarProcessoDoControlador()
        Try

            'verifica se possi internet,
            If Computador.ExisteConexaoInternet() Then

                If DtEsperarParaConsultarServidorBriviLio < Date.Now Then
                    Dim ParametroDAL As New ParametroBP(Enumerador.ModuloSistema.Valor, Me.usuarioVO)
                    ParametroDAL.ExecutaQueryTarefaBD()
                End If
            End If

        Catch ex As Exception
            'se der o erro de servidor não responde
            If ex.Message.IndexOf("O tempo limite de espera foi atingido") <> -1 Then
                DtEsperarParaConsultarServidorBriviLio = Date.Now.AddMinutes(30)
            End If
            'grava log
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogControlador", ex.Message, ex, Contexto.IdClienteBD)

        End Try
    End Sub


    ''' <summary>
    ''' Prints from a saved XML. A non-empty online key selects the file under XmlDeContingencia and
    ''' wins over the offline key. Otherwise a non-empty offline key selects the file under
    ''' XmlOffLine. With both keys empty the method throws before calling the printer. It either
    ''' returns True or throws.
    ''' </summary>
    Private Function _imprimirDanfeDarumaDr800(ByVal DsChaveXmlOnLine As String, ByVal DsChaveXmlOffLine As String) As Boolean
        Dim Retorno As Boolean = True
        Dim NomeDoArquivo As String

        If DsChaveXmlOnLine <> String.Empty Then
            ' For example, key K passed as the online argument gives
            ' CAMIMHO_ARQUIVOS_COMUNS\XmlDeContingencia\K.xml.
            NomeDoArquivo = Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlDeContingencia\" & DsChaveXmlOnLine & ".xml"
        ElseIf DsChaveXmlOffLine <> String.Empty Then
            NomeDoArquivo = Constante.CAMIMHO_ARQUIVOS_COMUNS + "\XmlOffLine\" & DsChaveXmlOffLine & ".xml"
        Else
            Throw New Exception("Não foi informado o Número da chave para impressão do Danfe-NFC-e")
        End If


        'DR 800

        'Acentos indisponíveis
        'Parâmetro  NomeDoArquivo:  String  AnsiString   Nome com o caminho do arquivo com extensão XML (por exemplo: C:\XML\NFe.xml).

        Dim iIndice As Integer = 48
        Dim iParam1 As Integer = 1
        'Parâmetro  iParam2:  Inteiro    AnsiString   Não.

        Dim Retorno_Daruma As Integer
        ' iIndice and iParam1 are passed as set above, and the two middle string arguments are
        ' empty.
        Retorno_Daruma = BriviLio.Valor.Comum.DarumaFramework_NFCe.DarumaDR800.iCFImprimir_NFCe_Daruma(NomeDoArquivo, String.Empty, String.Empty, iIndice, iParam1)


        ' Only a return of 1 counts as success. Any other code becomes an exception with the text
        ' produced by TrataRetorno for that code.
        If Not Retorno_Daruma = 1 Then

            Throw New Exception(DarumaFramework_NFCe.DarumaDR800.TrataRetorno(Retorno_Daruma))

        End If

        Return Retorno
    End Function

    ''' <summary>
    ''' None of the helpers from here on opens or closes a connection, so each must run inside a
    ''' caller that already opened one.
    ''' </summary>
    Private Sub _atualizarAndamentoVenda(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoAndamentoVenda As Enumerador.NoAndamentoVenda)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        _NotaSaidaDAL._atualizarAndamentoVenda(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoAndamentoVenda)
    End Sub

    ''' <summary>
    ''' The ByRef BDados parameter shadows the class field, so this helper and those like it run on
    ''' whatever connection the caller passes in.
    ''' </summary>
    Private Sub _atualizarInformacaoImpostosNotaSaida(ByRef BDados As BancoDeDados,
                                                      ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdTipoNF As Integer,
                                                      ByVal NoNota As Integer)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        _NotaSaidaDAL._atualizarInformacaoImpostosNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Sub

    Private Sub _atualizarCstENaturezaPisCofins(ByRef BDados As BancoDeDados,
                                                      ByVal CdPessoaUsuaria As Integer,
                                                      ByVal CdTipoNF As Integer,
                                                      ByVal NoNota As Integer)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        _NotaSaidaDAL._atualizarCstENaturezaPisCofins(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Sub

    Private Sub _gerarRegistroDeSaidaDeNotaFiscal(ByRef BDados As BancoDeDados,
                                                  ByVal CdPessoaUsuaria As Integer,
                                                  ByVal CdTipoNF As Integer,
                                                  ByVal NoNota As Integer,
                                                  ByVal IcCancelada As Boolean)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        _NotaSaidaDAL._gerarRegistroDeSaidaDeNotaFiscal(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, IcCancelada)
    End Sub

    Private Sub _totalizarNotaSaida(ByRef BDados As BancoDeDados,
                                    ByVal CdPessoaUsuaria As Integer,
                                    ByVal CdTipoNF As Integer,
                                    ByVal NoNota As Integer)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        _NotaSaidaDAL._totalizarNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Sub

    ''' <summary>
    ''' VlDesconto is handed to the DAL as given; no check for zero or negative values is made here.
    ''' </summary>
    Private Sub _ratearDescontaNoItemNotaSaida(ByRef BDados As BancoDeDados,
                                               ByVal CdPessoaUsuaria As Integer,
                                               ByVal CdTipoNF As Integer,
                                               ByVal NoNota As Integer,
                                               ByVal VlDesconto As Decimal)
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        _NotaSaidaDAL._ratearDescontaNoItemNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, VlDesconto)
    End Sub

    ''' <summary>
    ''' Updates the vehicle record for the plate if _VeiculoBP reports that it exists, and creates
    ''' it otherwise. A new record gets credit situation 3 and its text for sale type 21, or
    ''' situation 2 for sale type 12. Other sale types leave those fields as _consultar left them.
    ''' An existing record moved to a different client is set to situation 3, and _alterar runs even
    ''' when nothing changed.
    ''' </summary>
    Private Sub _salvarVeiculo(ByVal CdPessoaUsuaria As Integer, ByVal CdVeiculo As String, ByVal CdCliente As Integer, ByVal CdTipoVenda As Integer)
        Dim oVeiculoBo As New VeiculoBO(Me.BDados)

        With oVeiculoBo
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdVeiculo = CdVeiculo
            ' Loading the row first means the update branch keeps the record's current values. The
            ' existence check is a separate call.
            ._consultar()
            If _VeiculoBP()._existe(CdPessoaUsuaria, CdVeiculo) = False Then
                .CdPessoaUsuaria = CdPessoaUsuaria
                .CdVeiculo = CdVeiculo
                .CdCliente = CdCliente
                If CdTipoVenda = 21 Then
                    .DsSituacaoCredito = "INCLUSÃO AUTOMÁTICA P/EMISSÃO DE VENDA ACERTADO"
                    .NoSituacaoCredito = 3
                ElseIf CdTipoVenda = 12 Then
                    .DsSituacaoCredito = "INCLUSÃO AUTOMÁTICA P/EMISSÃO DE VENDA ACREDITO COM PLACA"
                    .NoSituacaoCredito = 2
                End If
                ._incluir()
            Else
                If Not .CdCliente = CdCliente Then
                    .NoSituacaoCredito = 3
                    .CdCliente = CdCliente
                End If
                ._alterar()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Throws with the message from the client check when that check returns False. Then, only when
    ''' ehCliente comes back False, it throws if the sale total exceeds the returned credit. For
    ''' example, credit 100 with a total of 150 throws, while a total of 100 passes because the
    ''' comparison is strict. The client check receives 0 as its value argument, so the sale total
    ''' is compared only here.
    ''' </summary>
    Private Sub _verificarCredito(ByVal CdPessoaUsuaria As Integer, ByVal CdVeiculo As String, ByVal CdCliente As Integer, ByVal VlTotalDaVenda As Decimal)
        Dim DsMensagemCreditoInsuficiente As String = String.Empty
        Dim VlCredito As Decimal = 0
        Dim IcVendaNaoPermitidaPorCredito As Boolean = False
        Dim ehCliente As Boolean = False

        If _clienteBP()._verificarCredito(CdPessoaUsuaria, CdVeiculo, CdCliente, 0, DsMensagemCreditoInsuficiente, VlCredito, IcVendaNaoPermitidaPorCredito, ehCliente) = False Then
            Throw New Exception(DsMensagemCreditoInsuficiente)
        End If

        If ehCliente = False AndAlso VlTotalDaVenda > VlCredito Then
            Throw New Exception(" O limite de credito do Cliente : " & CdCliente.ToString & " é insuficiente Saldo : " & VlCredito.ToString & " ; Total da venda : " & VlTotalDaVenda.ToString)
        End If
    End Sub

    Private Function _obterSituacaoDoCaixaDaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Return _NotaSaidaDAL._obterSituacaoDoCaixaDaNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    Private Function _verificaSeExisteCombustivelNaNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Return _NotaSaidaDAL._verificaSeExisteCombustivelNaNotaSaida(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    ''' <summary>
    ''' This helper uses the connection passed in; ObterVlPermitidoPorNota passes the one it has
    ''' just opened.
    ''' </summary>
    Private Function _obterVlPermitidoPorNota(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Decimal
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Return _NotaSaidaDAL._obterVlPermitidoPorNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    ''' <summary>
    ''' Unlike _obterVlPermitidoPorNota, this helper uses the class's BDados field.
    ''' </summary>
    Private Function _verificaSePodeIncluirItemNaNota(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Boolean
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Return _NotaSaidaDAL._verificaSePodeIncluirItemNaNota(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    Private Function _houveAcumuloCashbackBeblue(ByRef BDados As BancoDeDados, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Boolean
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Return _NotaSaidaDAL._houveAcumuloCashbackBeblue(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
    End Function

    ''' <summary>
    ''' Gets a new note number from the DAL, loads that note and saves it through the offline
    ''' routine. It then marks the original note with the new note's key and the
    ''' CancelandoUsandoNotaSubstituta progress state. The order matters: the key is read from
    ''' NotaSaida after _salvarNFCeOffLine, so it is whatever key that save leaves on the object.
    ''' </summary>
    Private Function _recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As Integer
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        Dim NoNotaNova As Integer = _NotaSaidaDAL._recriarUmaNovaNotaSaidaQuandoEntrarEmOffLine(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)


        Dim NotaSaida As New NotaSaidaBO(BDados)
        With NotaSaida
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoNF = CdTipoNF
            .NoNota = NoNotaNova
            ._consultar()

            ._salvarNFCeOffLine()

        End With

        ' A second BO loads the original note fresh, so the new note's fields on NotaSaida stay
        ' intact for reading its key.
        Dim NotaSaida2 As New NotaSaidaBO(BDados)
        With NotaSaida2
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoNF = CdTipoNF
            .NoNota = NoNota
            ._consultar()
            .DsChaveDaNotaSubstituta = NotaSaida.DsChaveNfe
            .NoAndamentoVenda = Enumerador.NoAndamentoVenda.CancelandoUsandoNotaSubstituta
            ._alterar()
        End With


        Return NoNotaNova
    End Function

    ''' <summary>
    ''' The DAL result must be 0. Any other value becomes an exception naming the procedure, so a
    ''' normal return is always 0.
    ''' </summary>
    Private Function _atualizaSaldoLancamentoPontoProgramaFidelidade(ByVal CdPessoaUsuaria As Integer,
                                                                    ByVal CdContaFidelidade As Integer) As Integer
        Dim _NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL

        If _NotaSaidaDAL._atualizaSaldoLancamentoPontoProgramaFidelidade(BDados, CdPessoaUsuaria, CdContaFidelidade) <> 0 Then
            Throw New Exception("Erro ao execultar a Proc. pLancamentoPontoProgramaFidelidade_AtualizaSaldo ")
        End If

        Return 0
    End Function

#End Region


End Class
