' Sends one NF-e or NFC-e to SEFAZ and turns the answer into either a saved, authorized note or a
' recorded status. _enviarParaSefaz builds and saves the note through _salvarNFCeOffLine and hands
' the built note to _enviarParaSefazOffLine. That method can also be called with only a key, and
' then it sends a note already written to the XmlOffLine folder. It picks homologation or
' production from the machine name and sends a one-note synchronous batch. If the batch is only
' received, it waits, polls the receipt and re-enters the status handling. Authorizations are
' saved to the hosted and local stores, recorded through _atualizarAndamentoNotaDeSaida and, for
' own-emission NF-e, mailed; rejections and failed queries are only recorded.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Partial Public Class NotaSaidaBO

#Region "Internal"

    ''' <summary>
    ''' Sends one offline-issued NFe read from disk and records the outcome. Returns True only when
    ''' an authorization (status 100 or 150) was saved and recorded, either directly or found
    ''' through the duplicate-key lookup. Every other outcome returns False or throws. The online
    ''' send (_enviarParaSefaz) hands in the note it just built as NfeGerada, so nothing is read, and
    ''' IcContingencia sends it and its queries to the SVC service.
    ''' </summary>
    Friend Function _enviarParaSefazOffLine(DsChave As String, NoStatusNF As StatusNFE, Optional NfeGerada As ValorNFe.XML.TNFe = Nothing, Optional IcContingencia As Boolean = False) As Boolean

        ' Tipo selects the SEFAZ environment and is passed to every send, query and save below, so
        ' a note is sent, queried and stored under the same environment.
        Dim Tipo As ValorNFe.TipoAmbiente
        Dim oCliente As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        ' The listed development and test machines get homologation; any other machine name gets
        ' production. Adding a test machine means adding its name here or to the list below,
        ' otherwise it sends to production.
        If My.Computer.Name = "NBDEV01" Then
            Tipo = ValorNFe.TipoAmbiente.Homologacao
        Else

            ' The prefix test below uses StartsWith, so names shorter than 8 characters are still
            ' checked against the list. Only an empty name goes straight to production.
            If String.IsNullOrEmpty(My.Computer.Name) Then
                Tipo = ValorNFe.TipoAmbiente.Producao
            Else
                If My.Computer.Name = "NBDEV02" OrElse
                    My.Computer.Name = "DESKTOP-DEV03" OrElse
                    My.Computer.Name.StartsWith("NBDEV004", StringComparison.Ordinal) OrElse
                    My.Computer.Name = "DESKTOP-DEV05" OrElse
                    My.Computer.Name = "SRV-TESTES" Then

                    Tipo = ValorNFe.TipoAmbiente.Homologacao
                Else
                    Tipo = ValorNFe.TipoAmbiente.Producao
                End If
            End If
        End If

        ' In VB, comparing a String to Nothing with = is also true for an empty string, so a blank
        ' certificate stops the method here, before any file is read or any network call is made.
        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' A note passed in by the caller is used as is; only a call with NfeGerada omitted reads
        ' the note from disk.
        Dim Nfe As ValorNFe.XML.TNFe = NfeGerada
        Dim Envio As New ValorNFe.XML.TEnviNFe

        If Nfe Is Nothing Then
            ' The XML comes from XmlOffLine\<DsChave>.xml in the shared folder, where _salvarNFCeOffLine saved it.
            Nfe = ValorNFe.XML.TNFe.LerArqvuivo(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, DsChaveNfe, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & DsChave & ".xml")

            ' Only notes read from disk and emitted on or before the fixed cutoff date get their
            ' QR code regenerated, with emission type 9, the environment and the certificate
            ' tokens; later notes keep the QR code already stored in the file.
            If Not (dtEmissao.Date > CDate("2018/10/03")) Then
                Nfe.GeraQrCode(ValorNFe.XML.TNFeInfNFeIdeTpEmis.Item9, CStr(Tipo), Contexto.CertificadoBO.DsToken1, Contexto.CertificadoBO.DsToken2)
            End If
        End If

        ' The batch holds exactly one note and asks for synchronous processing, so a normal answer
        ' carries the note's protocol directly instead of only a receipt number.
        With Envio
            .indSinc = ValorNFe.XML.TEnviNFeIndSinc.Sincrono
            .NFe = New ValorNFe.XML.TNFe(0) {}
            .NFe(0) = Nfe
        End With
        Dim Ret As ValorNFe.XML.TRetEnviNFe
        Try
            ' The UF code comes from the using company's person, then city, then state. The last
            ' argument is True only for own-emission NFC-e, which tells Enviar to use the NFC-e
            ' service. A failure here reaches the caller with nothing recorded.
            Ret = Envio.Enviar(CType(oCliente._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), Tipo, IcContingencia, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, NoNota, CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)
        Catch ex As Exception
            Throw ex
        End Try

' Case 103 jumps back to this label after its receipt query, so the status handling below runs a
' second time with the queried protocol already in Ret.Item.
TratarRetorno:
        Select Case Ret.cStat
            ' A 104 answer normally carries the protocol in Ret.Item. When it holds receipt data
            ' instead, the receipt is queried first and its first protocol replaces the item. A
            ' second pass through the jump from 103 already holds a protocol, so that block is
            ' skipped.
            Case 104
                'Lote Processado
                If Ret.Item.ToString().Contains("TRetEnviNFeInfRec") Then
                    Dim infRec As ValorNFe.XML.TRetEnviNFeInfRec = CType(Ret.Item, ValorNFe.XML.TRetEnviNFeInfRec)

                    If (Not String.IsNullOrEmpty(infRec.tMed)) Then
                        ' Waits the average processing time reported by SEFAZ plus one second; for
                        ' example, a tMed of 3 waits (3 + 1) * 1000 = 4000 ms. An empty tMed waits
                        ' a fixed 10 s instead.
                        Threading.Thread.Sleep(((Convert.ToInt32(infRec.tMed)) + 1) * 1000)
                    Else
                        Threading.Thread.Sleep(10000)
                    End If
                    Dim ConsLote As New ValorNFe.XML.TConsReciNFe(infRec.nRec)

                    ' The receipt query uses the same UF, environment, contingency flag and
                    ' certificate as the send, so it reaches the same service that received the
                    ' batch.
                    Dim oRetLote As ValorNFe.XML.TRetConsReciNFe = ConsLote.Consultar(CType(oCliente._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), Tipo, IcContingencia, Contexto.CertificadoBO.DsCertificado, CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

                    If oRetLote.cStat = "104" Then
                        If Not oRetLote.protNFe Is Nothing Then
                            ' Only the first protocol is taken, which fits the one-note batch
                            ' built above.
                            Ret.Item = oRetLote.protNFe(0)
                        Else
                            ' A processed receipt without protocol, and any receipt status other
                            ' than 104, are recorded as send problems with no key or protocol, and
                            ' the method returns False.
                            _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, "Problemas ao enviar a NFe: " & oRetLote.cStat & " - " & oRetLote.xMotivo & ", Consulta retornada sem protocolo.", False, 3, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                            Return False
                        End If
                    Else
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, "Problemas ao enviar a NFe: " & oRetLote.cStat & " - " & oRetLote.xMotivo, False, 3, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                        Return False
                    End If

                End If

                'Verifica o retorno da consulta interna 
                Select Case CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat
                    ' Authorized: the note that was sent and its protocol are joined into the
                    ' processed XML, which is then saved in both stores.
                    Case 100
                        'NFe Autorizada
                        Dim Notapro As New ValorNFe.XML.TNfeProc(Nfe, CType(Ret.Item, ValorNFe.XML.TProtNFe))
                        ' A failure to save into the hosted store is only written to the text
                        ' error log, so the local save and the status update still run. A failure
                        ' in the local save is not caught and propagates to the caller.
                        Try
                            Notapro.SalvarBancoHospedadoBriviLio(Tipo, CdTipoNF)
                        Catch ex As Exception
                            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
                        End Try
                        Notapro.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
                        ' Records status Autorizado with the key and protocol number taken from
                        ' the protocol. _consultar follows the update, and the e-mail is sent only
                        ' for own-emission NF-e with a person set (CdPessoa > 0), so NFC-e notes
                        ' are never mailed here.
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria,
                                                       CdTipoNF,
                                                       NoNota,
                                                       " ",
                                                       False,
                                                       3,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.nProt,
                                                       StatusNFE.Autorizado, -1, Date.MinValue, True, "")
                        _consultar()
                        If CdPessoa > 0 Then
                            If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                                _enviarEmail(False, "")
                            End If
                        End If
                        Return True

                    ' Authorized after the deadline runs exactly the same steps as status 100, so
                    ' a change to one branch normally belongs in the other as well.
                    Case 150 'Autorizado , mas fora de prazo
                        'NFe Autorizada
                        Dim Notapro As New ValorNFe.XML.TNfeProc(Nfe, CType(Ret.Item, ValorNFe.XML.TProtNFe))
                        Try
                            Notapro.SalvarBancoHospedadoBriviLio(Tipo, CdTipoNF)
                        Catch ex As Exception
                            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
                        End Try
                        Notapro.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, " ",
                                                       False, 3, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.nProt, StatusNFE.Autorizado, -1, Date.MinValue, True, "")
                        _consultar()
                        If CdPessoa > 0 Then
                            If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                                _enviarEmail(False, "")
                            End If
                        End If
                        Return True

                    Case 204 'rejeição: Duplicidade de NF-e, com diferença na Chave de Acesso
                        ' The rejected protocol's key, with any NFe prefix removed, is used to ask
                        ' SEFAZ for the current situation of the note already registered under
                        ' that key.
                        Dim conSefaz As New ValorNFe.XML.TConsSitNFe(CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe.Replace("NFe", ""))
                        Dim oRetCons As ValorNFe.XML.TRetConsSitNFe = conSefaz.Consultar(CType(oCliente._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), Tipo, IcContingencia, Contexto.CertificadoBO.DsCertificado, CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

                        ' Without a protocol in the situation answer, the rejection reason and
                        ' status are recorded with no key or protocol, and False is returned.
                        If Not oRetCons.protNFe Is Nothing Then

                            ' Only an authorized (100) or late-authorized (150) situation counts
                            ' as success; both branches find the matching local file and save it
                            ' the same way.
                            Select Case oRetCons.protNFe.infProt.cStat
                                Case 100

                                    'Nesse momento voce deve resgatar a NFe original do sistema, pois antes do Envio ela nao deve possuir o Protocolo. 
                                    Dim NfeResult As ValorNFe.XML.TNFe
                                    ' Every file whose name begins with the returned key is a
                                    ' candidate. The one whose signature digest, compared as
                                    ' Base64, equals digVal from SEFAZ is the version that was
                                    ' authorized. For example, if two signed versions of the same
                                    ' key were saved, only the one carrying the registered digest
                                    ' is joined to the protocol.
                                    Dim XmlsNas As String() = IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\", oRetCons.protNFe.infProt.chNFe & "*.xml")
                                    For Each Xml As String In XmlsNas
                                        NfeResult = ValorNFe.XML.TNFe.LerArqvuivo(Xml)
                                        If Convert.ToBase64String(NfeResult.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(oRetCons.protNFe.infProt.digVal) Then
                                            Exit For
                                        End If
                                        NfeResult = Nothing
                                    Next
                                    ' No file, or no file with a matching digest, leaves NfeResult
                                    ' as Nothing.
                                    If IsNothing(NfeResult) Then
                                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, "NFe não encontrada para o digestvalue do retono da SEFAZ.", False, 0, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                                        Return False
                                    End If

                                    ' The protocol from the situation query, not the rejected one,
                                    ' is attached to the matching note. Its key and protocol
                                    ' number are the ones recorded.
                                    Dim Notapro2 As New ValorNFe.XML.TNfeProc(NfeResult, oRetCons.protNFe)
                                    Try
                                        Notapro2.SalvarBancoHospedadoBriviLio(Tipo, CdTipoNF)
                                    Catch ex As Exception
                                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
                                    End Try
                                    Notapro2.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
                                    _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, " ", False, 3, oRetCons.protNFe.infProt.chNFe, oRetCons.protNFe.infProt.nProt, StatusNFE.Autorizado, -1, Date.MinValue, True, "")
                                    _consultar()
                                    If CdPessoa > 0 Then
                                        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                                            _enviarEmail(False, "")
                                        End If
                                    End If
                                    Return True

                                Case 150 'Autorizado , mas fora de prazo

                                    'Nesse momento voce deve resgatar a NFe original do sistema, pois antes do Envio ela nao deve possuir o Protocolo. 
                                    Dim NfeResult As ValorNFe.XML.TNFe
                                    ' Same digest lookup as in the 100 branch. A missing match is
                                    ' recorded and returns False without saving anything.
                                    Dim XmlsNas As String() = IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\", oRetCons.protNFe.infProt.chNFe & "*.xml")
                                    For Each Xml As String In XmlsNas
                                        NfeResult = ValorNFe.XML.TNFe.LerArqvuivo(Xml)
                                        If Convert.ToBase64String(NfeResult.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(oRetCons.protNFe.infProt.digVal) Then
                                            Exit For
                                        End If
                                        NfeResult = Nothing
                                    Next
                                    If IsNothing(NfeResult) Then
                                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, "NFe não encontrada para o digestvalue do retono da SEFAZ.", False, 0, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                                        Return False
                                    End If

                                    Dim Notapro2 As New ValorNFe.XML.TNfeProc(NfeResult, oRetCons.protNFe)
                                    Try
                                        Notapro2.SalvarBancoHospedadoBriviLio(Tipo, CdTipoNF)
                                    Catch ex As Exception
                                        LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroHospedadoXmlNfe", ex.Message, ex, Contexto.IdClienteBD)
                                    End Try
                                    Notapro2.SalvarNotaSaidaBancoLocal(BDados.Conexao, CdPessoaUsuaria, CdTipoNF, NoNota)
                                    _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, " ", False, 3, 
                                                                   oRetCons.protNFe.infProt.chNFe,
                                                                   oRetCons.protNFe.infProt.nProt,
                                                                   StatusNFE.Autorizado, -1, Date.MinValue, True, "")
                                    _consultar()
                                    If CdPessoa > 0 Then
                                        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                                            _enviarEmail(False, "")
                                        End If
                                    End If
                                    Return True

                                ' Any other situation records the original rejection's reason,
                                ' status and key, not those of the query, under DenegadaConting,
                                ' and returns False.
                                Case Else
                                    _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo & " - Status " & CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 0, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe, "", StatusNFE.DenegadaConting, -1, Date.MinValue, False, "")
                                    Return False
                            End Select
                        Else
                            _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria,
                                                                   CdTipoNF,
                                                                   NoNota,
                                                                   CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo & " - Status " & CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 3, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")

                            Return False
                        End If

                    ' A denied note records its key and protocol under Denegada and returns False;
                    ' the disabled case below does the same under Inutilizada.
                    Case 205 'Denegado
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo & " - Status " & CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 0,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.nProt, StatusNFE.Denegada, 0, Date.MinValue, False, "")
                        Return False

                    Case 206 'Inutilizada
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo & " - Status " & CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 0,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.chNFe, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.nProt, StatusNFE.Inutilizada, 0, Date.MinValue, False, "")
                        Return False

                    ' Any other protocol status records only the reason and status code, with no
                    ' key or protocol, and returns False.
                    Case Else
                        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota,
                                                       CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo & " - Status " & CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 0, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                        Return False
                End Select

            ' The receipt is queried only when tMed is present. With an empty tMed the method just
            ' waits 10 s. A protocol returned by the query is handled as a processed batch;
            ' otherwise this branch ends with the Boolean default, False.
            Case 103 'Lote recebido com sucesso
                ' When the answer does not hold receipt data, nothing is queried and the method
                ' ends with False.
                If Ret.Item.ToString().Contains("TRetEnviNFeInfRec") Then
                    Dim infRec As ValorNFe.XML.TRetEnviNFeInfRec = CType(Ret.Item, ValorNFe.XML.TRetEnviNFeInfRec)
                    If (Not String.IsNullOrEmpty(infRec.tMed)) Then
                        Threading.Thread.Sleep(((Convert.ToInt32(infRec.tMed)) + 1) * 1000)

                        Dim ConsLote As New ValorNFe.XML.TConsReciNFe(infRec.nRec)

                        Dim oRetLote As ValorNFe.XML.TRetConsReciNFe = ConsLote.Consultar(CType(oCliente._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), Tipo, IcContingencia, Contexto.CertificadoBO.DsCertificado, CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

                        If oRetLote.cStat = "104" Then
                            If Not oRetLote.protNFe Is Nothing Then
                                Ret.Item = oRetLote.protNFe(0)
                                ' Setting cStat to "104" makes the jump land in Case 104. Ret.Item
                                ' now holds a protocol, so the receipt block there is skipped and
                                ' the protocol status is evaluated directly.
                                Ret.cStat = oRetLote.cStat
                                GoTo TratarRetorno
                            Else
                                _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, "Problemas ao enviar a NFe: " & oRetLote.cStat & " - " & oRetLote.xMotivo & ", Consulta retornada sem protocolo.", False, 3, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                                Return False

                            End If

                        End If
                    Else
                        Threading.Thread.Sleep(10000)
                    End If
                End If

            ' Any other batch status must carry a protocol with a reason. A missing item or reason
            ' raises an exception containing the batch status, and nothing is recorded.
            Case Else
                Try
                    If Ret.Item Is Nothing Then
                        Throw New Exception("Erro no retorno item : " & Ret.cStat)
                    End If

                    If CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo Is Nothing Then
                        Throw New Exception("O DirectCast(Retorno.Item, BriviLio.ValorNFe.XML.TProtNFe) e Nothing " & Ret.cStat)
                    End If

                    ' With both present, the reason and status are recorded with no key or
                    ' protocol, and False is returned.
                    _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.xMotivo &
                                                   " - Status " &
                                                   CType(Ret.Item, ValorNFe.XML.TProtNFe).infProt.cStat, False, 0, "", "", StatusNFE.Nenhum, -1, Date.MinValue, False, "")
                    Return False
                Catch ex As Exception
                    Throw ex
                End Try

        End Select


    End Function

    ''' <summary>
    ''' Online send of this note: _salvarNFCeOffLine builds and signs it with normal emission (an
    ''' NF-e in contingency through SVC-AN; an NFC-e has no SVC, its contingency is the offline
    ''' mode) and saves its XML, then _enviarParaSefazOffLine sends it and records the answer.
    ''' </summary>
    Friend Function _enviarParaSefaz(ByVal IcContingencia As Boolean) As Boolean
        ' SVC contingency applies only to model 55, the NF-e. For example, a contingency call for
        ' a model 65 note runs with IcContingenciaSVC False and sends through the normal service.
        Dim IcContingenciaSVC As Boolean = IcContingencia AndAlso _obtertipoNF(False).DsModeloNF = "55"
        Dim Nfe As ValorNFe.XML.TNFe = Nothing
        ' Nfe starts as Nothing and is read on the next line, so _salvarNFCeOffLine must fill it
        ' through its third argument.
        _salvarNFCeOffLine(True, IcContingenciaSVC, Nfe)
        ' The Id has the form NFe followed by the access key; removing the prefix gives the bare
        ' key expected in DsChave. The built note is passed along, so nothing is read back from
        ' disk.
        Return _enviarParaSefazOffLine(Nfe.infNFe.Id.Replace("NFe", ""), NoStatusNFe, Nfe, IcContingenciaSVC)
    End Function

#End Region

End Class
