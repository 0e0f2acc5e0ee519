' Handles what happens to an issued outgoing note afterwards: cancelling it with the tax
' authority, marking it as voided in the database, e-mailing its XML and PDF, and downloading its
' XML. Cancelling and voiding end with the same follow-up. After the note's progress is recorded,
' five cleanup steps run, each in its own Try block, so a failure in one is written to the text
' error log and the others still run. Every status change goes through
' _atualizarAndamentoNotaDeSaida, which passes the values to the data layer built by
' FabricaDeDados. _enviarEmail reads a cached XML from the common files folder, and downloads it
' and builds the PDF when that file is missing.
Imports BriviLio.Valor.Comum
Imports BriviLio.ValorNFe
Imports System.Text
Imports BriviLio.Valor.Comum.Log

Partial Public Class NotaSaidaBO


    'CancelarSefaz
    Friend Function _cancelarSefaz() As Boolean

        Const COMPUTADOR_TESTE As String = "NBTESTE"


        Dim Ambiente As ValorNFe.TipoAmbiente

        ' The environment depends only on the machine name. The test machine name goes to
        ' Homologacao. After that, any name shorter than 8 characters goes to Producao, which also
        ' keeps the Substring(0, 8) below from failing. For example, a name such as "PC1" (length
        ' 3) gives Producao.
        If My.Computer.Name = COMPUTADOR_TESTE Then
            Ambiente = ValorNFe.TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            Ambiente = ValorNFe.TipoAmbiente.Producao
        ElseIf Not (My.Computer.Name <> "NBDEV01" AndAlso My.Computer.Name <> "DESKTOP-DEV0001" _
        AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVTST" AndAlso My.Computer.Name <> "DESKTOP-DEV0002") _
        OrElse My.Computer.Name = "SRV-HOMOLOG" Then
            Ambiente = ValorNFe.TipoAmbiente.Homologacao
        Else
            Ambiente = ValorNFe.TipoAmbiente.Producao
        End If

        ' The company, its city and its UF are fetched in turn. A missing link throws before
        ' anything is sent, because the event needs the UF code and the company's tax number.
        Dim Empresa As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)
        If Empresa Is Nothing Then Throw New Exception("Não possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")

        Dim Cidade As CidadeBO = Empresa._obterCidade(False)
        If Cidade Is Nothing Then Throw New Exception("Não possivel obter a Cidade na Nota de Saida")

        Dim Uf As UFBO = Cidade._obterUF(False)
        If Uf Is Nothing Then Throw New Exception("Não possivel obter a UF na Nota de Saida")

        Dim ret As New XML.TNfeProc
        Dim retEnvEvento As XML.TRetEnvEvento
        Dim envEvento As XML.TEnvEvento
        ' Loads the stored processed note by key. The cancellation event is built from it.
        ret.Ler(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DsChaveNfe)


        ' The certificate is checked before the event is built, because both building and sending
        ' the event use it.
        If Contexto.CertificadoBO.DsCertificado = Nothing Then Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        ' Dots, slashes and dashes are removed from the tax number, so "12.345.678/0001-90"
        ' becomes "12345678000190". The flag is 1 when a substitute note key is present and 0
        ' otherwise, and the key itself is passed along with it.
        envEvento = New XML.TEnvEvento(Empresa.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", ""), ret, Me.DsJustificativa, Empresa._obterCidade(False)._obterUF(False).CdUfIBGE, Contexto.CertificadoBO.DsCertificado, If(Me.DsChaveDaNotaSubstituta = String.Empty, 0, 1), Me.DsChaveDaNotaSubstituta)
        ' The last argument is True only for NFC-e, so the same event can be sent for either note
        ' type.
        retEnvEvento = envEvento.Enviar(Empresa._obterCidade(False)._obterUF(False).CdUfIBGE, Ambiente, False, Contexto.CertificadoBO.DsCertificado, Contexto.CertificadoBO.NoVersaoTLS, Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria)

        If retEnvEvento.cStat = 128 Then
            If retEnvEvento.retEvento.Item(0).infEvento.cStat = 135 Then
                ' Records the note as cancelled with progress 3 and status 2, account 0, and the
                ' event protocol stored as the cancellation protocol. This happens before any
                ' cleanup, so the cancellation is saved even if the cleanup steps fail.
                _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, " ", True, 3, , , 2, 0, , , retEnvEvento.retEvento.Item(0).infEvento.nProt)
                Try
                    Me.ArquivoBeBlue().CancelamentoBeblue(False, Me.CdTipoNF, Me.NoNota, String.Empty, 0, 0)
                Catch ex As Exception
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
                End Try
                Try
                    Me._desvincularNotaFaturadas(Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)
                Catch ex As Exception
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
                End Try

                Try
                    Me._desvincularCupomFiscal(Me.NoNota)
                Catch ex As Exception
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
                End Try

                Try
                    'Se for NFCe excluir o Abastecimento e a movimentação de Kardex
                    If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        Me._desvincularAbastecimentoEKardexDoItemNotaSaida(Me.CdTipoNF, Me.NoNota)
                    End If
                Catch ex As Exception
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
                End Try

                Try
                    'Se for NFCe excluir o recebimento caso a nota faturada ja tenha sido liquidada
                    If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                        Me._excluirRecebimentoDeNFCeCancelada(Me.CdTipoNF, Me.NoNota)
                    End If
                Catch ex As Exception
                    LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
                End Try

                Return True
            ElseIf retEnvEvento.retEvento.Item(0).infEvento.cStat = 573 OrElse retEnvEvento.retEvento.Item(0).infEvento.xMotivo = "Rejeicao: Duplicidade de Evento" Then
                _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, retEnvEvento.retEvento.Item(0).infEvento.xMotivo & " - Status " & retEnvEvento.retEvento.Item(0).infEvento.cStat, False, 0)
            Else
                _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, retEnvEvento.retEvento.Item(0).infEvento.xMotivo & " - Status " & retEnvEvento.retEvento.Item(0).infEvento.cStat, False, 0)
            End If

            Return False

        Else
            ' When the batch status is not 128, the batch-level reason is recorded, because no
            ' event-level answer is read.
            _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, retEnvEvento.xMotivo & " - Status " & retEnvEvento.cStat, False, 0)
        End If

        Return False

    End Function

    'InutilizarNoBD
    Friend Function _inutilizarNoBD() As Boolean

        _atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, CdTipoNF, NoNota, " ", False, 3, , 1, 5, 0)

        ' Each cleanup step is wrapped separately, so an error is logged and the method still
        ' returns True.
        Try
            Me.ArquivoBeBlue().CancelamentoBeblue(False, Me.CdTipoNF, Me.NoNota, String.Empty, 0, 0)
        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
        End Try
        Try

            Me._desvincularNotaFaturadas(Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)
        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
        End Try
        Try

            Me._desvincularCupomFiscal(Me.NoNota)
        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
        End Try
        Try


            'Se for NFCe excluir o Abastecimento e a movimentação de Kardex
            If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                Me._desvincularAbastecimentoEKardexDoItemNotaSaida(Me.CdTipoNF, Me.NoNota)
            End If
        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
        End Try
        Try

            'Se for NFCe excluir o recebimento caso a nota faturada ja tenha sido liquidada
            If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                Me._excluirRecebimentoDeNFCeCancelada(Me.CdTipoNF, Me.NoNota)
            End If
        Catch ex As Exception
            LogErrosEmTxt.Escrever(Constante.CAMIMHO_ARQUIVOS_COMUNS, "LogErroNotaSaida", ex.Message, ex, Contexto.IdClienteBD)
        End Try

        Return True

    End Function

    'EnviarEmail
    Friend Function _enviarEmail(Optional ByVal IcEnviarEmailDoFormulario As Boolean = False, Optional ByVal DsEmailPDV As String = "") As Boolean

        Dim PessoaDaNota As PessoaBO = Nothing
        If Me.CdPessoa > 0 Then
            PessoaDaNota = Me._obterPessoa(False)
            If PessoaDaNota Is Nothing Then Throw New Exception("Não possivel obter a Pessoa na Nota de Saida")
        End If

        Dim EMail As String

        ' AndAlso binds tighter than OrElse, so this reads as "no person, or a person with neither
        ' address". When CdPessoa is 0, short-circuiting keeps the Nothing PessoaDaNota from being
        ' read.
        If Me.CdPessoa = 0 OrElse PessoaDaNota.DsEMailCliente = Nothing AndAlso PessoaDaNota.NmEMailContasPagar = Nothing Then

            If IcEnviarEmailDoFormulario AndAlso DsEmailPDV = String.Empty Then
                EMail = InputBox("Não exite email cadastrado  Nota :" & Me.NoNota.ToString() & ", informe ou clique em <cancelar> para desistir.", "Enviar Email")
                ' An empty input (the user cancelled or typed nothing) leaves the method without
                ' sending.
                If EMail = String.Empty Then Exit Function
            ElseIf IcEnviarEmailDoFormulario AndAlso DsEmailPDV <> String.Empty Then
                EMail = DsEmailPDV
                If EMail = String.Empty Then Exit Function
            Else
                Exit Function
            End If
        Else

            If PessoaDaNota.NmEMailContasPagar <> Nothing AndAlso PessoaDaNota.DsEMailCliente <> Nothing Then
                EMail = PessoaDaNota.NmEMailContasPagar & ";" & PessoaDaNota.DsEMailCliente
            ElseIf PessoaDaNota.DsEMailCliente <> Nothing Then
                EMail = PessoaDaNota.DsEMailCliente
            ElseIf PessoaDaNota.NmEMailContasPagar <> Nothing Then
                EMail = PessoaDaNota.NmEMailContasPagar
            End If
        End If

        Dim Assunto As String = "Nota Fiscal Eletrônica; " & Contexto.NmFantasiaCliente
        Dim Corpo As New StringBuilder
        Corpo.AppendLine("Emitido por : " & Contexto.NmFantasiaCliente & " ,segue em ")
        Corpo.AppendLine("")
        Corpo.AppendLine("anexo os arquivos XML e DANFE referente a NF: " & Me.NoNota.ToString())
        Corpo.AppendLine("")
        Corpo.AppendLine(", Esse é um e-mail automatico")

        Dim anexos As String

        ' If the cached XML is missing, it is downloaded first and the PDF is built from the
        ' database only when the PDF file is also missing. If the XML is cached, the PDF is always
        ' rebuilt from that file.
        If Not System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml") Then

            ValorNFe.XML.TNfeProc.BaixarXml(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DsChaveNfe, Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml")

            If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then

                If Not System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Me.DsChaveNfe & "-Nfe.pdf") Then
                    Dim DANFe As New ValorNFe.PDF.DANFe
                    DANFe.GetDANFe(BDados.Conexao, Me.DsChaveNfe, False)
                End If

            ElseIf Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then


                If Not System.IO.File.Exists(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Me.DsChaveNfe & "-Nfce.pdf") Then
                    Dim DANFCe As New ValorNFe.PDF.DANFENFCe
                    DANFCe.GetDANFCe(BDados.Conexao, Me.DsChaveNfe, False, True, Me.NmPessoa, Me.NmClienteVeiculo, Me.NmMotorista, Me.NoRequisicao, Me.CdTipoVenda, Me.NmPessoaCaixa, Me.CdVeiculo, Me.NoKm, Me.NmObservacao)
                End If
            Else
                ' Only NF-e and NFC-e are handled. Any other CdTipoNF stops here with an exception
                ' before anything is sent.
                Throw New Exception("O tipo CdTipoNF :" & Me.CdTipoNF.ToString & " não é invalido")
            End If
        Else
            Dim RetNfce As ValorNFe.XML.TNfeProc = ValorNFe.XML.TNfeProc.LerArqvuivo(Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml")
            If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
                Dim DANFe As New ValorNFe.PDF.DANFe
                DANFe.GetDANFe(RetNfce.NFe, RetNfce.protNFe, False)
            ElseIf Me.CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then
                Dim DANFCe As New ValorNFe.PDF.DANFENFCe
                DANFCe.GerarDANFCe(RetNfce.NFe, RetNfce.protNFe, False, Me.NmPessoa, Me.NmClienteVeiculo, Me.NmMotorista, Me.NoRequisicao, Me.CdTipoVenda, Me.NmPessoaCaixa, Me.CdVeiculo, Me.NoKm, Me.NmObservacao)
            Else
                Throw New Exception("O tipo CdTipoNF :" & Me.CdTipoNF.ToString & " não é invalido")
            End If
        End If

        If Me.CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then
            ' Attachments are a semicolon-separated list of paths. For NF-e with a receivable
            ' account above zero, the billing PDF named after that account number is added as a
            ' third file.
            If Me.CdContaAReceber > 0 Then
                anexos = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Me.DsChaveNfe & "-Nfe.pdf;" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml;" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Faturamento\" & Me.CdContaAReceber.ToString() & ".pdf"
            Else
                anexos = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Me.DsChaveNfe & "-Nfe.pdf;" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml"
            End If
        Else
            anexos = Constante.CAMIMHO_ARQUIVOS_COMUNS & "\Danfe\" & Me.DsChaveNfe & "-Nfce.pdf;" & Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlDeContingencia\" & Me.DsChaveNfe & ".xml"
        End If


        ' The two branches make the same call. They differ only in that the form path rethrows
        ' after logging, so the form can show the error.
        If IcEnviarEmailDoFormulario = True Then
            Try

                GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA, Constante.EMAILREMETENTE, EMail, Assunto, anexos, Corpo.ToString())
            Catch e As Exception
                LogErros.Escrever(My.Application.Log, e, TraceEventType.Error, Contexto.IdClienteBD)
                Throw e
            End Try
        Else
            Try
                GerarEMail.EMail.EnviarEMailPeloGenerico(Constante.SERVIDORSMTP, Constante.PORTA, Constante.SSL, Constante.USUARIO, Constante.SENHA, Constante.EMAILREMETENTE, EMail, Assunto, anexos, Corpo.ToString())
            Catch e As Exception
                LogErros.Escrever(My.Application.Log, e, TraceEventType.Error, Contexto.IdClienteBD)
            End Try
        End If

    End Function

    'BaixarXml
    Friend Function _baixarXml(ByRef DsConexaoLocal As SqlClient.SqlConnection, DsCaminho As String, DsCaminhoXML As String) As Boolean

        Dim status As Boolean = False
        Try
            ValorNFe.XML.TNfeProc.BaixarXml(Me.BDados.Conexao, Me.CdPessoaUsuaria, Me.CdTipoNF, Me.DsChaveNfe, DsCaminhoXML)
            status = True
        Catch ex As Exception
            ' The text before the first colon is compared with the not-found text. For example,
            ' "Não foi encontrado Xml para nota de chave: 123" matches, so the note is marked and
            ' a line with date, number and key is written to the "Notas Sem XML" file under
            ' DsCaminho. The IndexOf check avoids a Substring error on messages with no colon.
            If ex.Message.IndexOf(":") >= 0 AndAlso ex.Message.Substring(0, ex.Message.IndexOf(":")).Trim = "Não foi encontrado Xml para nota de chave" Then
                Me._atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, "Não foi encontrado Xml para nota", False, 0)
                BriviLio.Valor.Comum.Texto.Escrever(DsCaminho, "Notas Sem XML", "Data : " & Me.dtEmissao & " ; Nota : " & Me.NoNota & " ; Chave : " & Me.DsChaveNfe)
            ElseIf ex.Message.Contains("Timeout") Then
                Me._atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, "Erro de timeout", False, 0)
            Else
                Throw ex
            End If
        End Try

        Return status

    End Function

    'AtualizarAndamentoNotaDeSaida
    Friend Sub _atualizarAndamentoNotaDeSaida(CdPessoaUsuaria As Integer, CdTipoNf As Integer, NoNota As String, DsMotivoRejeicao As String, _
                                              IcCancelada As Boolean, NoAndamentoVenda As Integer, Optional DsChaveNfe As String = "", Optional DsProtocoloNfe As String = "", _
                                              Optional NoStatusNFe As Enumerador.StatusNFE = Nothing, Optional CdContaAReceber As Integer = -1, Optional DtLimiteTransmissaoNf As Date = Nothing, _
                                              Optional IcLimparDtLimiteTransmissaoNf As Boolean = False, Optional DsProtocoloCancelamento As String = "")

        ' Parameters such as CdTipoNf, NoNota, DsChaveNfe and CdContaAReceber share names with the
        ' instance's members, so the arguments, not the note's own values, go to the data layer.
        ' Omitted optionals are passed as they are: an empty key and protocols, account -1, the
        ' enum's default status and a Nothing date.
        Dim NotaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        NotaSaidaDAL._atualizarAndamentoNotaDeSaida(Me.BDados, CdPessoaUsuaria, CdTipoNf, NoNota, DsMotivoRejeicao, _
                                                    IcCancelada, NoAndamentoVenda, DsChaveNfe, DsProtocoloNfe, NoStatusNFe, _
                                                    CdContaAReceber, DtLimiteTransmissaoNf, IcLimparDtLimiteTransmissaoNf, DsProtocoloCancelamento)
    End Sub

End Class
