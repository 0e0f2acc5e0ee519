' Talks to the SEFAZ web services for the outgoing invoice held by this partial class. It queries
' the situation of an access key, renders the DANFE or DANFCE for printing or viewing, and voids
' (inutiliza) a single number or a range. Each SEFAZ method picks homologation or production from
' the machine name, loads the company's person, city and UF and the certificate from Contexto, and
' calls a ValorNFe XML type. It then records the outcome through _atualizarAndamentoNotaDeSaida,
' keyed by the note's type and number. Side steps whose failure should not undo the SEFAZ result,
' such as the hosted-database save or unlinking related records, run in their own Try blocks and
' only write to a log.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Log

Partial Public Class NotaSaidaBO

#Region "Métodos"


    ''' <summary>
    ''' Queries SEFAZ for the key DsChave. When the returned protocol carries "100", it rebuilds the
    ''' authorized XML from a local file, saves it to the hosted and local databases and marks the
    ''' note Autorizado. Every path ends by writing the status code and reason into the note's
    ''' progress and returning them joined by an asterisk, so cStat "X" with xMotivo "Y" gives
    ''' "X*Y".
    ''' </summary>
    Friend Function _verificarStatusDaNFNoSefaz(ByVal DsChave As String) As String

        Dim RetorInternoDoSefaz As String = String.Empty
        ' No default value; each branch of the If below assigns it.
        Dim TipoAmb As ValorNFe.TipoAmbiente
        ' Homologation or production is picked from the machine name. The Length < 8 branch must
        ' stay before the Substring(0, 8) test, which throws on shorter names. Developer machines
        ' and "PC-HOMOLOG" get homologation.
        If My.Computer.Name = "NBDEV01" OrElse My.Computer.Name = "NBDEV02" Then
            TipoAmb = ValorNFe.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV02" OrElse My.Computer.Name = "DESKTOP-DEV04") OrElse
                My.Computer.Name.Substring(0, 8) = "NBDEV003" OrElse My.Computer.Name = "DESKTOP-DEV05" OrElse My.Computer.Name = "PC-HOMOLOG" Then
            TipoAmb = BriviLio.ValorNFe.TipoAmbiente.Homologacao
        Else
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        End If

        Dim pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

        ' The consultation needs the company's UF, so a missing person stops the method here,
        ' before any SEFAZ call.
        If pessoa Is Nothing Then
            Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim CConsSitNfe As New ValorNFe.XML.TConsSitNFe(DsChave)

        ' The UF code comes from the company's own city. The last argument is True only when this
        ' note is an NFC-e of own emission.
        Dim RetConsSitNFe As ValorNFe.XML.TRetConsSitNFe = CConsSitNfe.Consultar(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, TipoAmb, False, Contexto.CertificadoBO.DsCertificado, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

        Dim ConsultarArrayNfe As String()
        Dim TNFe As ValorNFe.XML.TNFe = Nothing
        ' All three branches end with the same progress update and return value. The nesting only
        ' decides whether the authorized XML is rebuilt, which needs a status other than "217", a
        ' protocol, and a protocol status of "100".
        If RetConsSitNFe.cStat <> "217" Then
            If (RetConsSitNFe.protNFe IsNot Nothing) Then
                If RetConsSitNFe.protNFe.infProt.cStat = "100" Then
                    Try
                        ' Files are matched with the access key as a prefix, so several saved
                        ' files for one key can be candidates. Xml310 is searched first, and
                        ' XmlOffLine only when Xml310 holds none.
                        ConsultarArrayNfe = IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Xml310\", RetConsSitNFe.protNFe.infProt.chNFe & "*.xml")
                        If ConsultarArrayNfe.Length = 0 Then
                            ConsultarArrayNfe = IO.Directory.GetFiles(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\", RetConsSitNFe.protNFe.infProt.chNFe & "*.xml")
                        End If
                        For Each item As String In ConsultarArrayNfe
                            ' A file that fails to parse throws to the outer Catch, which ends the
                            ' search for every remaining candidate.
                            TNFe = ValorNFe.XML.TNFe.LerArqvuivo(item)
                            ' The candidate whose signature DigestValue equals the protocol's
                            ' digVal is the one that was authorized. Both byte arrays are turned
                            ' into Base64 so they compare by content rather than by reference.
                            If Convert.ToBase64String(TNFe.Signature.SignedInfo.Reference.DigestValue) = Convert.ToBase64String(RetConsSitNFe.protNFe.infProt.digVal) Then
                                Exit For
                            End If
                            ' Cleared before the next file is tried, so after the loop TNFe holds
                            ' either the matched file or Nothing.
                            TNFe = Nothing
                        Next
                        ' TNFe stays Nothing when no file's digest matched the protocol.
                        If Not IsNothing(TNFe) Then
                            ' Pairs the signed note with SEFAZ's protocol to form the processed
                            ' document that both saves below store.
                            Dim NFeProc As New ValorNFe.XML.TNfeProc(TNFe, RetConsSitNFe.protNFe)

                            ' A failure saving to the hosted database is logged to text and
                            ' swallowed, so the local save and the status update below still run.
                            Try
                                Call NFeProc.SalvarBancoHospedadoBriviLio(TipoAmb, _
                                                                       Me.CdTipoNF)
                            Catch ex As Exception
                                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroHospedadoXmlNfe", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                            End Try

                            ' Saved under this note's own person, type and number taken from Me,
                            ' not under values read from the XML.
                            NFeProc.SalvarNotaSaidaBancoLocal(BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

                            ' Marks the note Autorizado, using the access key and protocol number
                            ' from SEFAZ's answer.
                            Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                           Me.NoNota, " ", False, 3, RetConsSitNFe.protNFe.infProt.chNFe, RetConsSitNFe.protNFe.infProt.nProt, BriviLio.Valor.Comum.Enumerador.StatusNFE.Autorizado, -1, Date.MinValue, True, "")

                            ' Deletes every candidate file found for the key, including those
                            ' whose digest did not match. This happens only after the local save
                            ' and the status update succeed, because an exception above skips this
                            ' loop.
                            For Each item As String In ConsultarArrayNfe
                                IO.File.Delete(item)
                            Next
                        End If
                    Catch ex As Exception
                        ' Any error in the file search, XML read, local save or deletion ends up
                        ' here and is only logged; the progress update below still runs.
                        Call LogErros.Escrever(My.Application.Log, ex, TraceEventType.Error, Contexto.IdClienteBD)
                    End Try
                End If

                ' This update follows the protocol block in every case, so an authorized note also
                ' receives it, carrying the SEFAZ status and reason.
                Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                                                        Me.NoNota, "Status: " & RetConsSitNFe.cStat & ", Descrição: " & RetConsSitNFe.xMotivo, False, 0, "", "", _
                                                        BriviLio.Valor.Comum.Enumerador.StatusNFE.Indefinido, -1, Date.MinValue, False, "")
                RetorInternoDoSefaz = RetConsSitNFe.cStat & "*" & RetConsSitNFe.xMotivo
            Else

                ' Reached when SEFAZ returned no protocol. Only the status text is recorded, and
                ' no XML file is read.
                Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                                                        Me.NoNota, "Status: " & RetConsSitNFe.cStat & ", Descrição: " & RetConsSitNFe.xMotivo, False, 0, "", "", _
                                                        BriviLio.Valor.Comum.Enumerador.StatusNFE.Indefinido, -1, Date.MinValue, False, "")
                RetorInternoDoSefaz = RetConsSitNFe.cStat & "*" & RetConsSitNFe.xMotivo
            End If
        Else
            ' Reached when cStat is "217". No protocol is inspected, and only the status text is
            ' recorded.
            Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                                                Me.NoNota, "Status: " & RetConsSitNFe.cStat & ", Descrição: " & RetConsSitNFe.xMotivo, False, 0, "", "", _
                                                BriviLio.Valor.Comum.Enumerador.StatusNFE.Indefinido, -1, Date.MinValue, False, "")
            RetorInternoDoSefaz = RetConsSitNFe.cStat & "*" & RetConsSitNFe.xMotivo
        End If

        Return RetorInternoDoSefaz
    End Function

    ''' <summary>
    ''' Produces the DANFE for NF-e, or the DANFCE for NFC-e, from the note stored under
    ''' Me.DsChaveNfe, then marks the note Impresso. The customer, vehicle, driver, sale and
    ''' observation arguments reach only the NFC-e generator.
    ''' </summary>
    Friend Function _imprimirDanfe(ByVal CdTipoNF As Integer, _
                                   ByVal IcNotaDeEntrada As Boolean, _
                                   ByVal IcNFCeOffLine As Boolean, _
                                   ByVal NmCliente As String, _
                                   ByVal NmClienteVeiculo As String, _
                                   ByVal NmMotorista As String, _
                                   ByVal NoRequisicao As Integer, _
                                   ByVal CdTipoVenda As Integer, _
                                   ByVal NmFuncionario As String, _
                                   ByVal CdVeiculo As String, _
                                   ByVal NoKM As Integer, _
                                   ByVal NmObservacao As String) As Boolean

        Dim IcImprimiuDanfe As Boolean = False
        ' The branch reads the CdTipoNF argument, while the progress update below is keyed by
        ' Me.CdTipoNF. Any other model throws before anything is recorded.
        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then

            Dim danfe As New ValorNFe.PDF.DANFe()
            danfe.GetDANFe(Me.BDados.Conexao, Me.DsChaveNfe, IcNotaDeEntrada)
            ' The flag is set only after the generator returns, so the method either returns True
            ' or throws; it never returns False.
            IcImprimiuDanfe = True

        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
            Dim danfce As New ValorNFe.PDF.DANFENFCe()
            danfce.GetDANFCe(Me.BDados.Conexao, Me.DsChaveNfe, IcNotaDeEntrada, IcNFCeOffLine, _
                             NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, _
                             CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, NmObservacao)
            IcImprimiuDanfe = True
        Else
            Throw New Exception("Impressão invalida para esse tipo de Modelo de NF : " & CdTipoNF.ToString())
        End If

        ' An offline NFC-e is left without the Impresso mark; every other rendered note gets it.
        If IcNFCeOffLine = False Then

            Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                                                Me.NoNota, " ", False, 3, "", "", _
                                                BriviLio.Valor.Comum.Enumerador.StatusNFE.Impresso, -1, Date.MinValue, False, "")

        End If

        Return IcImprimiuDanfe

    End Function

    ''' <summary>
    ''' Renders the note the same way as _imprimirDanfe, with the same True-or-throw result. The
    ''' difference is that the Impresso status is recorded unconditionally, offline NFC-e included.
    ''' </summary>
    Friend Function _visualizarDanfe(ByVal CdTipoNF As Integer, _
                                   ByVal IcNotaDeEntrada As Boolean, _
                                   ByVal IcNFCeOffLine As Boolean, _
                                   ByVal NmCliente As String, _
                                   ByVal NmClienteVeiculo As String, _
                                   ByVal NmMotorista As String, _
                                   ByVal NoRequisicao As Integer, _
                                   ByVal CdTipoVenda As Integer, _
                                   ByVal NmFuncionario As String, _
                                   ByVal CdVeiculo As String, _
                                   ByVal NoKM As Integer, _
                                   ByVal NmObservacao As String) As Boolean

        Dim IcImprimiuDanfe As Boolean = False
        If CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then

            Dim danfe As New ValorNFe.PDF.DANFe()
            danfe.GetDANFe(Me.BDados.Conexao, Me.DsChaveNfe, IcNotaDeEntrada)
            IcImprimiuDanfe = True

        ElseIf CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
            Dim danfce As New ValorNFe.PDF.DANFENFCe()
            danfce.GetDANFCe(Me.BDados.Conexao, Me.DsChaveNfe, IcNotaDeEntrada, IcNFCeOffLine, _
                             NmCliente, NmClienteVeiculo, NmMotorista, NoRequisicao, _
                             CdTipoVenda, NmFuncionario, CdVeiculo, NoKM, NmObservacao)
            IcImprimiuDanfe = True
        Else
            Throw New Exception("Impressão invalida para esse tipo de Modelo de NF : " & CdTipoNF.ToString())
        End If

        ' Unlike _imprimirDanfe, there is no IcNFCeOffLine check before this update.
        Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, _
                                            Me.NoNota, " ", False, 3, "", "", _
                                            BriviLio.Valor.Comum.Enumerador.StatusNFE.Impresso, -1, Date.MinValue, False, "")

        Return IcImprimiuDanfe

    End Function

    ''' <summary>
    ''' Voids this note's own number with SEFAZ, passing Me.NoNota as both the first and the last
    ''' number of the range. On success it cleans up the records linked to that number and returns
    ''' True; otherwise it throws with SEFAZ's status and reason.
    ''' </summary>
    Friend Function _inutilizarSefaz() As Boolean

        ' Initialized to production, then reassigned by the same machine-name rule as
        ' _verificarStatusDaNFNoSefaz, where the Length < 8 test must come before Substring(0, 8).
        Dim TipoAmb As ValorNFe.TipoAmbiente = ValorNFe.TipoAmbiente.Producao

        If My.Computer.Name = "NBDEV01" OrElse My.Computer.Name = "NBDEV02" Then
            TipoAmb = ValorNFe.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV02" OrElse My.Computer.Name = "DESKTOP-DEV04") OrElse
                My.Computer.Name.Substring(0, 8) = "NBDEV003" OrElse My.Computer.Name = "DESKTOP-DEV05" OrElse My.Computer.Name = "PC-HOMOLOG" Then
            TipoAmb = ValorNFe.TipoAmbiente.Homologacao
        Else
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        End If

        ' The checks run in the order person, city, UF, note type, certificate. Each throws with
        ' its own message before any request is built.
        Dim pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

        If pessoa Is Nothing Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim cidade As CidadeBO = pessoa._obterCidade(False)

        If cidade Is Nothing Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If

        Dim uf As UFBO = cidade._obterUF(False)

        If uf Is Nothing Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        ' Supplies the model and series that identify the number range being voided.
        Dim tipoNfe As TipoNFBO = _obtertipoNF(False)

        If tipoNfe Is Nothing Then
            Throw New Exception("Não foi possivel obter o Tipo Nfe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        ' The CNPJ or CPF is stripped of punctuation, so "12.345.678/0001-90" becomes
        ' "12345678000190". The series comes from Int32.Parse(tipoNfe.DsSerie), which throws if
        ' that text is not an integer.
        Dim TInutNfe As New ValorNFe.XML.TInutNFe(CType(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), tipoNfe.DsModeloNF, Int32.Parse(tipoNfe.DsSerie), TipoAmb, Contexto.CertificadoBO.DsCertificado, Me.NoNota, Me.NoNota, Me.DsJustificativa)
        ' Besides the certificate, the request passes the TLS version from Contexto. The last
        ' argument is True only when Me.CdTipoNF is NFC-e.
        Dim RetTInutNFe As ValorNFe.XML.TRetInutNFe = TInutNfe.Enviar(CType(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), TipoAmb, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)
        ' 102 is the only cStat accepted. The Inutilizado status is written with SEFAZ's protocol
        ' number before any clean-up, so it stands even if every step below fails.
        If RetTInutNFe.infInut.cStat = 102 Then
            Call _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, _
                                                Me.NoNota, " ", False, 3, "", RetTInutNFe.infInut.nProt, _
                                                BriviLio.Valor.Comum.Enumerador.StatusNFE.Inutilizado, 0, Date.MinValue, False, "")
            ' Each clean-up step has its own Try, so a failure is logged to LogErroNotaSaida while
            ' the next steps and the True return still happen.
            Try
                Me.ArquivoBeBlue.CancelamentoBeblue(False, CdTipoNF, Me.NoNota, String.Empty, 0, 0)
            Catch ex As Exception
                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
            End Try
            Try
                _desvincularNotaFaturadas(Me.CdPessoaUsuaria, CdTipoNF, Me.NoNota)
            Catch ex As Exception
                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
            End Try
            Try
                _desvincularCupomFiscal(Me.NoNota)
            Catch ex As Exception
                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
            End Try
            Try
                ' Unlinking fuel supply and kardex, and deleting receipts, apply only to NFC-e.
                If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                    _desvincularAbastecimentoEKardexDoItemNotaSaida(CdTipoNF, NoNota)
                End If
            Catch ex As Exception
                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
            End Try
            Try
                If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                    _excluirRecebimentoDeNFCeCancelada(CdTipoNF, NoNota)
                End If
            Catch ex As Exception
                Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
            End Try
            Return True
        Else
            ' Any other status aborts with the code and reason on separate lines, and this method
            ' has recorded nothing for the note.
            Throw New Exception("Status: " & RetTInutNFe.infInut.cStat & vbCrLf & RetTInutNFe.infInut.xMotivo)
        End If

    End Function
    ''' <summary>
    ''' Voids the inclusive range NoNotaInicial to NoNotaFinal under the given series. A NoSerie of
    ''' -1 takes the series from tipoNfe.CdSubSerie, rather than parsing DsSerie as the
    ''' parameterless overload does.
    ''' </summary>
    Friend Function _inutilizarSefaz(ByVal CdTipoNF As Integer, ByVal NoSerie As Integer, ByVal NoNotaInicial As Integer, ByVal NoNotaFinal As Integer, ByVal IcNotaExisteNoSistema As Boolean) As Boolean

        Dim TipoAmb As ValorNFe.TipoAmbiente = ValorNFe.TipoAmbiente.Producao

        If My.Computer.Name = "NBDEV01" OrElse My.Computer.Name = "NBDEV02" Then
            TipoAmb = ValorNFe.TipoAmbiente.Homologacao
        ElseIf (My.Computer.Name.Length < 8) Then
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        ElseIf (My.Computer.Name = "NBDEV02" OrElse My.Computer.Name = "DESKTOP-DEV04") OrElse
                My.Computer.Name.Substring(0, 8) = "NBDEV003" OrElse My.Computer.Name = "DESKTOP-DEV05" OrElse My.Computer.Name = "PC-HOMOLOG" Then
            TipoAmb = ValorNFe.TipoAmbiente.Homologacao
        Else
            TipoAmb = ValorNFe.TipoAmbiente.Producao
        End If

        Dim pessoa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

        If pessoa Is Nothing Then
            Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        End If

        Dim cidade As CidadeBO = pessoa._obterCidade(False)

        If cidade Is Nothing Then
            Throw New Exception("Não possivel obter a Cidade na Nota de Saida")
        End If

        Dim uf As UFBO = cidade._obterUF(False)

        If uf Is Nothing Then
            Throw New Exception("Não possivel obter a UF na Nota de Saida")
        End If

        Dim tipoNfe As TipoNFBO = _obtertipoNF(False)

        If tipoNfe Is Nothing Then
            Throw New Exception("Não foi possivel obter o Tipo Nfe")
        End If

        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If
        ' -1 is the only value that triggers the lookup; any other value, including 0, is sent as
        ' given.
        If NoSerie = -1 Then
            NoSerie = tipoNfe.CdSubSerie
        End If
        Dim TInutNfe As New ValorNFe.XML.TInutNFe(CType(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), pessoa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), tipoNfe.DsModeloNF, NoSerie, TipoAmb, Contexto.CertificadoBO.DsCertificado, NoNotaInicial, NoNotaFinal, Me.DsJustificativa)
        ' The NFC-e flag here comes from Me.CdTipoNF, while the status updates and clean-up below
        ' use the CdTipoNF argument.
        Dim RetTInutNFe As ValorNFe.XML.TRetInutNFe = TInutNfe.Enviar(CType(pessoa._obterCidade(False)._obterUF(False).CdUfIBGE, ValorNFe.TipoUF), TipoAmb, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)
        ' Local records are touched only when the caller says the numbers exist in the system.
        ' Otherwise an accepted void returns False, so False means accepted with nothing updated,
        ' not a rejection.
        If RetTInutNFe.infInut.cStat = 102 AndAlso IcNotaExisteNoSistema = True Then
            ' For a range of 10 to 12, numbers 10, 11 and 12 are each updated with the same
            ' protocol number. If NoNotaFinal is below NoNotaInicial, the loop is skipped and True
            ' is still returned.
            For PnInicial As Integer = NoNotaInicial To NoNotaFinal
                ' This update sits outside any Try. An exception here propagates to the caller,
                ' leaving earlier numbers processed and later ones untouched.
                _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, _
                                               PnInicial, " ", False, 3, "", RetTInutNFe.infInut.nProt, _
                                               BriviLio.Valor.Comum.Enumerador.StatusNFE.Inutilizado, 0, Date.MinValue, False, "")
                ' Each number PnInicial gets the same per-step isolation as the single-number
                ' overload.
                Try
                    Me.ArquivoBeBlue.CancelamentoBeblue(False, CdTipoNF, PnInicial, String.Empty, 0, 0)
                Catch ex As Exception
                    Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                End Try
                Try
                    _desvincularNotaFaturadas(Me.CdPessoaUsuaria, CdTipoNF, PnInicial)
                Catch ex As Exception
                    Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                End Try
                Try
                    _desvincularCupomFiscal(PnInicial)
                Catch ex As Exception
                    Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                End Try
                Try
                    If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        _desvincularAbastecimentoEKardexDoItemNotaSaida(CdTipoNF, PnInicial)
                    End If
                Catch ex As Exception
                    Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                End Try
                Try
                    If CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        _excluirRecebimentoDeNFCeCancelada(CdTipoNF, PnInicial)
                    End If
                Catch ex As Exception
                    Call LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, _
                                                "LogErroNotaSaida", _
                                                ex.Message, ex, Contexto.IdClienteBD)
                End Try
            Next
            Return True
        ElseIf RetTInutNFe.infInut.cStat = 102 Then
            Return False
        Else
            ' Any status other than 102 throws, whether or not the notes exist locally.
            Throw New Exception("Status: " & RetTInutNFe.infInut.cStat & vbCrLf & RetTInutNFe.infInut.xMotivo)
        End If

    End Function

#End Region

End Class
