' Assembles one outgoing fiscal note from the current NotaSaidaBO instance and the shared
' Contexto, which holds the user company and its certificate, and writes it to disk as signed XML.
' The data flows in a fixed order. The emitter's person, city and UF and the note type are loaded
' first, then the optional customer, then the header, items and payments go into an NFCapa model.
' Items must be built before idDest is chosen, because idDest reads the first item's CFOP. The
' finished NFCapa goes into a TNFe, which is saved under the shared XmlOffLine folder; offline
' saves then update the note's status and reload it.
Imports System.Collections.Generic
Imports System.Net.Mime
Imports System.Xml
Imports System.Xml.Serialization
Imports BriviLio.ValorNFe
Imports System.Linq
Imports BriviLio.ValorNFe.Model
Imports BriviLio.ValorNFe.XML
Imports BriviLio.ValorNFe.Enumerador
Imports System.IO.StringWriter
Imports NReco.PdfGenerator
Imports Npgsql
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports BriviLio.ValorNFe.ServicoNFe
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports DFe.Classes.Entidades
Imports System.Drawing.Imaging
Imports BriviLio.Valor.Controlador.CupomFiscal
Imports BriviLio.Valor.Controlador.ControladorConta
Imports BriviLio.Valor.Comum.Conversor
Imports BriviLio.Valor.BoletoBancario
Imports BriviLio.Valor.Comum

Partial Public Class NotaSaidaBO

    ''' <summary>
    ''' Builds the NFC-e from the emitter, customer, items and payments, saves it as offline
    ''' contingency XML and marks the note offline. It returns True on success; every failure
    ''' surfaces as an exception. With IcEnviarOnLine (from _enviarParaSefaz) it builds the note for
    ''' the online send instead: normal emission, or SVC-AN with IcContingenciaSVC; it saves the XML
    ''' the same way, leaves the note's status alone and hands the signed note back in NFeGerada.
    ''' </summary>
    Friend Function _salvarNFCeOffLine(Optional ByVal IcEnviarOnLine As Boolean = False, Optional ByVal IcContingenciaSVC As Boolean = False, Optional ByRef NFeGerada As BriviLio.ValorNFe.XML.TNFe = Nothing) As Boolean

        Dim daoCupomFiscal As ICupomFiscalDAL
        daoCupomFiscal = FabricaDeDados.FabricarCupomFiscalDAL
        ' Starts False and is set True only at the end of the Try block, after the XML is saved
        ' and, offline, the status is recorded; every other exit is an exception.
        Dim _situacao As Boolean

        Dim tpAmb As BriviLio.ValorNFe.TipoAmbiente
        Dim NFCapa As New BriviLio.ValorNFe.Model.NFCapa
        Dim UfEmitente As String = String.Empty, UfDest As String = String.Empty

        ' The environment comes from the machine name. Two named machines always get homologation.
        ' Any name shorter than 8 characters gets production, and that test must come first so the
        ' later Substring(0, 8) cannot throw. A name in the listed set or starting with the
        ' 8-character prefix gets homologation, and all other names get production.
        If My.Computer.Name = "NBDEV01" OrElse My.Computer.Name = "NBDEV02" Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Producao
        ElseIf Not (My.Computer.Name <> "NBDEV02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVTST" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "QA-HOMOLOG" Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Homologacao
        Else
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Producao
        End If

        ' Each link of the emitter chain (person, then city, then UF) is required, and the first
        ' missing one throws. UfEmitente comes from the person's own DsSiglaUF, not from the UF
        ' object, and is later compared with UfDest to decide the interstate ICMS rate.
        Dim _pessoaUsuaria As PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

        If _pessoaUsuaria Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa através da EmpresaUsuaria na Nota de Saida")
        Dim _cidadeUsuario As CidadeBO = _pessoaUsuaria._obterCidade(False)
        If _cidadeUsuario Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade na Nota de Saida")
        Dim _ufUsuario As UFBO = _cidadeUsuario._obterUF(False)
        If _ufUsuario Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
        UfEmitente = _pessoaUsuaria.DsSiglaUF

        ' The note type supplies the model and series. A series that is not numeric makes
        ' Int16.Parse throw a FormatException further down.
        Dim _tipoNFe As TipoNFBO = _obtertipoNF(False)
        If _tipoNFe Is Nothing Then Throw New Exception("Não foi possivel obter o Tipo Nfe")

        Dim _pessoaCliente As PessoaBO = Nothing
        Dim _cidadeCliente As CidadeBO
        Dim _ufCliente As UFBO
        ' A customer is optional only for NFCeEmissaoPropria. In that case _pessoaCliente stays
        ' Nothing and UfDest stays empty, which skips the destination block and the interstate
        ' rate later on. Any other note type with no customer throws.
        If CdPessoa <> 0 Then
            _pessoaCliente = Me._obterPessoa(False)
            If _pessoaCliente Is Nothing Then Throw New Exception("Não foi possivel obter a Pessoa na Nota de Saida")
            _cidadeCliente = _pessoaCliente._obterCidade(False)
            If _cidadeCliente Is Nothing Then Throw New Exception("Não foi possivel obter a Cidade  na Nota de Saida")
            _ufCliente = _cidadeCliente._obterUF(False)
            If _ufCliente Is Nothing Then Throw New Exception("Não foi possivel obter a UF na Nota de Saida")
            UfDest = _pessoaCliente.DsSiglaUF
        ElseIf CdTipoNF <> Comum.Enumerador.TipoNF.NFCeEmissaoPropria AndAlso CdPessoa = 0 Then
            Throw New Exception("É obrigatório informar o destinatario")
        End If

        ' Recomputes tpAmb with the same machine-name rules. The value set here is the one written
        ' into NFCapa.Ambiente.
        If My.Computer.Name = "NBDEV01" OrElse My.Computer.Name = "NBDEV02" Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Homologacao
        ElseIf My.Computer.Name.Length < 8 Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Producao
        ElseIf Not (My.Computer.Name <> "NBDEV02" AndAlso My.Computer.Name <> "DESKTOP-DEV0003" AndAlso My.Computer.Name.Substring(0, 8) <> "NBDEVTST" AndAlso My.Computer.Name <> "DESKTOP-DEV0005") OrElse My.Computer.Name = "QA-HOMOLOG" Then
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Homologacao
        Else
            tpAmb = BriviLio.ValorNFe.TipoAmbiente.Producao
        End If

        'Emissão
        NFCapa.NumeroNF = NoNota
        NFCapa.Modelo = _tipoNFe.DsModeloNF
        NFCapa.Serie = Int16.Parse(_tipoNFe.DsSerie)
        NFCapa.Ambiente = tpAmb
        ' A sequential longer than 8 digits keeps only its first 8. For example, 1234567890
        ' becomes "12345678" and then 12345678; shorter values pass through unchanged.
        If CdSequencialNota.ToString.Length > 8 Then
            NFCapa.Sequencial = CType(CdSequencialNota.ToString.Substring(0, 8), Integer)
        Else
            NFCapa.Sequencial = CdSequencialNota
        End If

        ' The municipality of the taxable event and the UF code both come from the emitter's city
        ' IBGE codes, not from the customer's.
        NFCapa.cMunFG = _cidadeUsuario.CdCidadeIBGE
        NFCapa.UF = _cidadeUsuario._obterUF(False).CdUfIBGE
        ' Offline contingency requires a justification and a contingency time. The time is taken
        ' at save time, not from dtEmission. SVC-AN needs them too; normal emission takes neither.
        If Not IcEnviarOnLine Then
            NFCapa.TipoEmissao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpEmis._9__Contingência_Off_Line_da_NFC_e
            NFCapa.JustificativaContingencia = "Não existe internet no momento da transmissão da nota"
            NFCapa.DataContingencia = Date.Now
        ElseIf IcContingenciaSVC Then
            NFCapa.TipoEmissao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpEmis.SVC_AN
            NFCapa.JustificativaContingencia = "O serviço da Sefaz autorizadora não esta respondendo"
            NFCapa.DataContingencia = Date.Now
        Else
            NFCapa.TipoEmissao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpEmis.Normal
        End If
        NFCapa.indPres = BriviLio.ValorNFe.XML.TNFeInfNFeIdeIndPres._1__Operação_presencial
        ' With a carrier, the note's own freight modality is used; without one, modFrete falls
        ' back to the fixed enumeration value shown.
        If CdTransportador > 0 Then
            NFCapa.modFrete = Me.NoModalidadeDoFrete
        Else
            NFCapa.modFrete = BriviLio.ValorNFe.XML.TNFeInfNFeTranspModFrete._5__Transporte_próprio_por_conta_de_terceiros
        End If

        If CdTransportador > 0 AndAlso NFCapa.indPres = BriviLio.ValorNFe.XML.TNFeInfNFeIdeIndPres._4_NFC_e_em_operação_com_entrega_a_domicílio Then
            NFCapa.TranspCNPJ = _pessoaUsuaria.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", "")
            NFCapa.TranspxNome = _pessoaUsuaria.NmPessoa
            NFCapa.TranspxEnder = _pessoaUsuaria.NmLogradouro
            NFCapa.TranspxMun = _cidadeUsuario.NmCidade
            NFCapa.TranspUF = _ufUsuario.DsSiglaUF
        End If

        ' The accountant's CNPJ/CPF is added as the party authorised to obtain the XML. With a
        ' customer present, it is added only if it differs from the customer's document after
        ' special characters are stripped. The stored value keeps only dots, slashes and hyphens
        ' removed, so "11.222.333/0001-44" becomes "11222333000144".
        If Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade > 0 Then
            Dim _cnpjCpfEscritorioContabilidade As String = _obterPessoaFornecedor(Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade, False).CdCgcCpf
            If Not _pessoaCliente Is Nothing AndAlso Not _cnpjCpfEscritorioContabilidade = Nothing Then
                If BriviLio.Valor.Comum.Texto.SubstituiCaracteresEspeciais(_cnpjCpfEscritorioContabilidade) <> BriviLio.Valor.Comum.Texto.SubstituiCaracteresEspeciais(_pessoaCliente.CdCgcCpf) Then
                    NFCapa.CnpjOuCpfAutXML = _cnpjCpfEscritorioContabilidade.Replace(".", "").Replace("/", "").Replace("-", "")
                End If

            Else
                If Not _cnpjCpfEscritorioContabilidade = Nothing Then
                    NFCapa.CnpjOuCpfAutXML = _cnpjCpfEscritorioContabilidade.Replace(".", "").Replace("/", "").Replace("-", "")
                End If
            End If

        End If

        ' The nature of the operation is the note's DsOperacao, trimmed and with accents removed.
        NFCapa.NaturezaOpercao = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos((Me.DsOperacao.Trim))
        NFCapa.DataEmissao = Me.dtEmissao
        ' The exit date takes DtVencimento, not the emission date.
        NFCapa.DataSaidaEntrada = Me.DtVencimento
        NFCapa.TipoOperacao = BriviLio.ValorNFe.XML.TNFeInfNFeIdeTpNF._1__Saida
        ' The additional info is the PDV message, then ";" and the IBPT tax text, then "; " and
        ' the note's own extra info when present. Each CRLF becomes a space so the text stays on
        ' one line. This first cap is 5000 characters; after the fuel data is appended further
        ' down, the text is cut again to 499.
        If Me._obterInformacaoAdicionarl <> Nothing Then
            NFCapa.DsInformacaoAdicional = Contexto.EmpresaUsuariaBO.DsMensagemPDV & ";" & DsImpostoIBPT.Replace(Chr(13) & Chr(10), " ") & "; " & Me._obterInformacaoAdicionarl.Replace(Chr(13) & Chr(10), " ")
        Else
            NFCapa.DsInformacaoAdicional = Contexto.EmpresaUsuariaBO.DsMensagemPDV & ";" & DsImpostoIBPT.Replace(Chr(13) & Chr(10), " ")
        End If

        If NFCapa.DsInformacaoAdicional.Length > 5000 Then
            NFCapa.DsInformacaoAdicional = NFCapa.DsInformacaoAdicional.Substring(0, 5000)
        End If

        If _pessoaUsuaria.CdCgcCpf <> Nothing Then
            NFCapa.EmissorCNPJ = _pessoaUsuaria.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", "")
        End If

        If Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade > 0 Then
            Dim _cnpjCpfEscritorioContabilidade As String = _obterPessoaFornecedor(Contexto.EmpresaUsuariaBO.CdFornecedorEscritorioContabilidade, False).CdCgcCpf
            If Not _pessoaCliente Is Nothing AndAlso Not _cnpjCpfEscritorioContabilidade = Nothing Then
                If BriviLio.Valor.Comum.Texto.SubstituiCaracteresEspeciais(_cnpjCpfEscritorioContabilidade) <> BriviLio.Valor.Comum.Texto.SubstituiCaracteresEspeciais(_pessoaCliente.CdCgcCpf) Then
                    NFCapa.CnpjOuCpfAutXML = _cnpjCpfEscritorioContabilidade.Replace(".", "").Replace("/", "").Replace("-", "")
                End If

            Else
                If Not _cnpjCpfEscritorioContabilidade = Nothing Then
                    NFCapa.CnpjOuCpfAutXML = _cnpjCpfEscritorioContabilidade.Replace(".", "").Replace("/", "").Replace("-", "")
                End If
            End If

        End If

        ' The operation code picks the note's purpose and its reference. Codes 30, 32, 98 and 99
        ' are returns, 35 is complementary, 36 is adjustment, and 31 and 100 are normal notes with
        ' a reference. All of these need a non-blank origin key. Code 91 references coupons, and
        ' any other code is a plain normal note with no reference.
        Select Case Me.CdOperacao
            Case 30, 32, 98, 99

                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._3__Devolução_Retorno
                ReDim NFCapa.NFRef(1)

                NFCapa.NFRef(0) = New NFRef
                NFCapa.NFRef(0).TipoDocumento = Model.TipoDocumento._0_Eletronica

                If Me.DsChaveNfeOrigem.Trim <> String.Empty Then
                    NFCapa.NFRef(0).ChaveAcesso = Me.DsChaveNfeOrigem.Trim
                Else
                    Throw New Exception("Quando a operação da nota for 'Devolução' é obrigatório informar a Chave de origem")
                End If

            Case 35

                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._1__Complementar
                ReDim NFCapa.NFRef(1)

                NFCapa.NFRef(0) = New NFRef
                NFCapa.NFRef(0).TipoDocumento = Model.TipoDocumento._0_Eletronica

                If Me.DsChaveNfeOrigem.Trim <> String.Empty Then
                    NFCapa.NFRef(0).ChaveAcesso = Me.DsChaveNfeOrigem.Trim
                Else
                    Throw New Exception("Quando a operação da nota for 'Complementar' é obrigatório informar a Chave de origem")
                End If
            Case 36

                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._2__Ajuste
                ReDim NFCapa.NFRef(1)

                NFCapa.NFRef(0) = New NFRef
                NFCapa.NFRef(0).TipoDocumento = Model.TipoDocumento._0_Eletronica

                If Me.DsChaveNfeOrigem.Trim <> String.Empty Then
                    NFCapa.NFRef(0).ChaveAcesso = Me.DsChaveNfeOrigem.Trim
                Else
                    Throw New Exception("Quando a operação da nota for 'Ajuste' é obrigatório informar a Chave de origem")
                End If
            Case 31, 100

                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._0__Normal
                ReDim NFCapa.NFRef(1)

                NFCapa.NFRef(0) = New NFRef
                NFCapa.NFRef(0).TipoDocumento = Model.TipoDocumento._0_Eletronica

                If Me.DsChaveNfeOrigem.Trim <> String.Empty Then
                    NFCapa.NFRef(0).ChaveAcesso = Me.DsChaveNfeOrigem.Trim
                Else

                    Throw New Exception("Quando a operação da nota for 'Devolução' é obrigatório informar a Chave de origem")
                End If
            Case 91
                ' Cupom Sat Vinculado na Nota do Cliente
                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._0__Normal
                Dim _i As Int32 = 0

                ' The coupon list is a semicolon-separated string. For example, "123; 456" gives
                ' two ECF references: nECF 1 with nCOO "123", and nECF 2 with nCOO "456", each
                ' trimmed and with model "2B".
                Dim _relacaoCupomCliente As String = _obterRelacaoDeCuponsXML()

                If _relacaoCupomCliente Is Nothing OrElse String.IsNullOrEmpty(_relacaoCupomCliente) Then
                    Throw New Exception("Não foi encontrado nenhum cupom relacionado para essa nota ")
                End If

                Dim _arrayRelacaoDeCupons As String() = _relacaoCupomCliente.Split(";")

                ReDim NFCapa.NFRef(_arrayRelacaoDeCupons.Length)
                For i = 0 To _arrayRelacaoDeCupons.Length - 1

                    NFCapa.NFRef(i) = New NFRef
                    NFCapa.NFRef(i).TipoDocumento = Model.TipoDocumento._2_ECF
                    NFCapa.NFRef(i).ModECF = "2B"
                    NFCapa.NFRef(i).nECF = i + 1
                    NFCapa.NFRef(i).nCOO = _arrayRelacaoDeCupons(i).Trim
                Next
            Case Else

                NFCapa.finNFe = BriviLio.ValorNFe.XML.TFinNFe._0__Normal
        End Select

        ' With strings, VB treats "<> Nothing" as "not empty", so a blank name throws the message
        ' below. A name longer than 60 characters keeps its first 59. The company name, unlike the
        ' other emitter text fields, is not accent-stripped.
        If _pessoaUsuaria.NmPessoa.Trim <> Nothing Then
            If _pessoaUsuaria.NmPessoa.Trim.Length <= 60 Then
                NFCapa.EmissorRazaoSocial = _pessoaUsuaria.NmPessoa.Trim
            Else
                NFCapa.EmissorRazaoSocial = _pessoaUsuaria.NmPessoa.Trim.Substring(0, 59)
            End If
        Else
            Throw New Exception("O nome do Emitente esta vazio")
        End If
        If _pessoaUsuaria.NmFantasia <> Nothing Then
            If _pessoaUsuaria.NmFantasia.Trim.Length <= 60 Then
                NFCapa.EmissorNomeFantasia = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmFantasia.Trim)
            Else
                NFCapa.EmissorNomeFantasia = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmFantasia.Trim.Substring(0, 59))
            End If
        Else
            Throw New Exception("O nome fantasia do Emitente esta vazio")
        End If
        If _pessoaUsuaria.NmLogradouro <> Nothing Then
            If _pessoaUsuaria.NmLogradouro.Trim.Length <= 60 Then
                NFCapa.EmissorLogradouro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmLogradouro.Trim)
            Else
                NFCapa.EmissorLogradouro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmLogradouro.Trim.Substring(0, 59))
            End If
        Else
            Throw New Exception("O nome do logradouro do Emitente esta vazio")
        End If
        NFCapa.EmissorNumLogradouro = _pessoaUsuaria.NoImovel
        If _pessoaUsuaria.NmBairro <> Nothing Then
            If _pessoaUsuaria.NmBairro.Trim.Length <= 60 Then
                NFCapa.EmissorBairro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmBairro.Trim)
            Else
                NFCapa.EmissorBairro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmBairro.Trim.Substring(0, 59))
            End If
        Else
            Throw New Exception("O nome do bairro do Emitente esta vazio")
        End If
        ' The CEP keeps only dots and hyphens removed. When it is empty the field is left unset
        ' rather than rejected.
        If _pessoaUsuaria.CdEp <> Nothing Then
            NFCapa.EmissorCEP = _pessoaUsuaria.CdEp.Replace(".", "").Replace("-", "")
        End If
        ' Only the first 13 characters of the phone are used. For example, "(11) 9876-5432"
        ' becomes "(11) 9876-543", then "11 9876543" (10 characters, so it passes the 9-character
        ' minimum), and finally "119876543" once spaces are removed. A result shorter than 9
        ' characters drops the phone.
        If _pessoaUsuaria.CdTelefone <> Nothing Then
            If Left(_pessoaUsuaria.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
                NFCapa.EmissorFone = Nothing
            Else
                NFCapa.EmissorFone = Left(_pessoaUsuaria.CdTelefone, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
            End If
        End If
        NFCapa.EmissorInscricaoEstadual = _pessoaUsuaria.CdIEstRg.Replace(".", "").Replace("-", "")
        ' The tax regime maps to CRT. Simples excess and normal regime give 3, plain Simples
        ' Nacional gives 1, and any other stored option throws with the stored number in the
        ' message.
        If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = Comum.Enumerador.NoOpcaoTributacaoReceitaFederal.SimplesNacionalExcesso OrElse Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = Comum.Enumerador.NoOpcaoTributacaoReceitaFederal.Normal Then
            NFCapa.EmissorRegimeTributario = 3
        ElseIf Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = Comum.Enumerador.NoOpcaoTributacaoReceitaFederal.SimplesNacional Then
            NFCapa.EmissorRegimeTributario = 1
        Else
            Throw New Exception("A tributaçao que está na tabela EmpresaUsuaria no campo OpcaoTributacaoReceitaFederal é :" & Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal.ToString() & " esse número e invalido.")
        End If
        NFCapa.EmissorCodigoCidade = _cidadeUsuario.CdCidadeIBGE
        If _pessoaUsuaria.NmCidade.Trim.Length <= 60 Then
            NFCapa.EmissorCidade = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmCidade.Trim)
        Else
            NFCapa.EmissorCidade = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaUsuaria.NmCidade.Trim.Substring(0, 59))
        End If
        NFCapa.EmissorUF = _cidadeUsuario._obterUF(False).DsSiglaUF.Trim

        ' For a numeric field, "<> Nothing" means "<> 0", so this block runs exactly when the
        ' customer chain was loaded and validated above.
        If Me.CdPessoa <> Nothing Then  'Se for cliente indentificado

            ' The customer's CNPJ/CPF, name, street, district and CEP are mandatory here, and each
            ' missing one throws with the customer code in the message.
            If Not _pessoaCliente.CdCgcCpf Is Nothing Then
                NFCapa.DestCNPJ = _pessoaCliente.CdCgcCpf.Replace(".", "").Replace("/", "").Replace("-", "")
            Else
                Throw New Exception("O CNPJ ou CPF do cliente de código : " & _pessoaCliente.CdPessoa.ToString() & " está vazio")
            End If

            If _pessoaCliente.NmPessoa <> Nothing Then
                If _pessoaCliente.NmPessoa.Trim.Length <= 60 Then
                    NFCapa.DestRazaoSocial = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmPessoa.Trim)
                Else
                    NFCapa.DestRazaoSocial = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmPessoa.Trim.Substring(0, 59))
                End If
            Else
                Throw New Exception("O nome do cliente de código : " & _pessoaCliente.CdPessoa.ToString() & " está vazio")
            End If

            If _pessoaCliente.NmLogradouro <> Nothing Then
                If _pessoaCliente.NmLogradouro.Trim.Length <= 60 Then
                    NFCapa.DestLogradouro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmLogradouro.Trim)
                Else
                    NFCapa.DestLogradouro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmLogradouro.Trim.Substring(0, 59))
                End If
            Else
                Throw New Exception("O nome do Logradouro do cliente de código : " & _pessoaCliente.CdPessoa.ToString() & " está vazio")
            End If

            ' A complement is sent only if something other than dots, slashes and hyphens remains,
            ' so "--" is left out.
            If Not _pessoaCliente.DsComplemento Is Nothing Then
                If _pessoaCliente.DsComplemento.Replace(".", "").Replace("/", "").Replace("-", "").Trim <> "" Then
                    If _pessoaCliente.DsComplemento.Trim.Length <= 60 Then
                        NFCapa.DestComplemento = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.DsComplemento.Trim)
                    Else
                        NFCapa.DestComplemento = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.DsComplemento.Trim.Substring(0, 59))
                    End If
                End If
            End If


            ' A missing house number becomes 0 rather than an error.
            If _pessoaCliente.NoImovel <> Nothing Then
                NFCapa.DestNumLogradouro = _pessoaCliente.NoImovel
            Else
                NFCapa.DestNumLogradouro = 0
            End If

            If _pessoaCliente.NmBairro <> Nothing Then
                If _pessoaCliente.NmBairro.Trim.Length <= 60 Then
                    NFCapa.DestBairro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmBairro.Trim)
                Else
                    NFCapa.DestBairro = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmBairro.Trim.Substring(0, 59))
                End If
            Else
                Throw New Exception("O nome do bairro do cliente de código : " & _pessoaCliente.CdPessoa.ToString() & " está vazio")
            End If

            If _pessoaCliente.CdEp <> Nothing Then
                NFCapa.DestCEP = _pessoaCliente.CdEp.Replace(".", "").Replace("-", "")
            Else
                Throw New Exception("O CEP do cliente de código : " & _pessoaCliente.CdPessoa.ToString() & " está vazio")
            End If

            ' The customer phone takes one of three paths. Above 13 characters, it is dropped when
            ' its stripped first 13 characters are shorter than 9. Below 13, the whole value goes
            ' through RetirarCaracterEspeciais. Otherwise the first 13 characters are stripped, so
            ' "(11)98765-4321" becomes "1198765432".
            If _pessoaCliente.CdTelefone <> Nothing Then
                If _pessoaCliente.CdTelefone.Length > 13 AndAlso _pessoaCliente.CdTelefone.Substring(0, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Trim.Length < 9 Then
                    NFCapa.DestFone = Nothing
                Else
                    If _pessoaCliente.CdTelefone.Length < 13 Then
                        NFCapa.DestFone = BriviLio.Valor.Comum.ValidarCampo.RetirarCaracterEspeciais(_pessoaCliente.CdTelefone)
                    Else
                        NFCapa.DestFone = _pessoaCliente.CdTelefone.Substring(0, 13).Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace(" ", "")
                    End If
                End If
            End If

            ' Person type 1 never sends a state registration. Types 2 and 3 send it stripped of
            ' punctuation, unless it is empty or exactly "ISENTO". Any other type sends none.
            If _pessoaCliente.NoTipoPessoa = 1 Then
                NFCapa.DestInscricaoEstadual = Nothing
            ElseIf _pessoaCliente.NoTipoPessoa = 3 Then
                If _pessoaCliente.CdIEstRg = Nothing OrElse _pessoaCliente.CdIEstRg.Trim = "ISENTO" Then
                    NFCapa.DestInscricaoEstadual = Nothing
                ElseIf _pessoaCliente.CdIEstRg.Trim <> Nothing Then
                    NFCapa.DestInscricaoEstadual = _pessoaCliente.CdIEstRg.Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace("/", "").Trim
                End If
            ElseIf _pessoaCliente.NoTipoPessoa = 2 Then
                If _pessoaCliente.CdIEstRg = Nothing OrElse _pessoaCliente.CdIEstRg.Trim = "ISENTO" Then
                    NFCapa.DestInscricaoEstadual = Nothing
                ElseIf _pessoaCliente.CdIEstRg.Trim <> Nothing Then
                    NFCapa.DestInscricaoEstadual = _pessoaCliente.CdIEstRg.Replace("(", "").Replace(")", "").Replace(".", "").Replace("-", "").Replace("/", "").Trim
                End If
            Else
                NFCapa.DestInscricaoEstadual = Nothing
            End If
            NFCapa.DestCodigoMunIBGE = _cidadeCliente.CdCidadeIBGE
            If _pessoaCliente.NmCidade.Trim.Length <= 60 Then
                NFCapa.DestNomCid = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmCidade.Trim)
            Else
                NFCapa.DestNomCid = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(_pessoaCliente.NmCidade.Trim.Substring(0, 59))
            End If
            NFCapa.DestUF = _cidadeCliente._obterUF(False).DsSiglaUF.Trim
        End If
        NFCapa.NFIten = New List(Of Model.NFIten)

        ' The item count is taken once so that other expenses and freight can be split evenly
        ' across the items further down.
        Dim _quantidadeDeItemNaNota As Integer = Me._obterItens().Count
        'controle do encerrante
        Dim _informacaoAdicional As String = String.Empty

        For Each item As ItemNotaSaidaBO In Me._obterItens

            Dim _itemNota As New Model.NFIten

            With _itemNota

                .OrdemItem = item.NoItem
                If item.CdProduto = 0 Then Throw New Exception("A nota está sem item")
                .cProd = item.CdProduto.ToString
                If item.NmProduto Is Nothing Then
                    Throw New Exception("O nome do produto de código : " & item.CdProduto.ToString() & " está vazio")
                Else
                    If item.NmProduto.Trim = "" Then Throw New Exception("O nome do produto de código : " & item.CdProduto.ToString() & " está vazio")
                End If

                ' Operations 96 and 97 replace each item's description with the accent-stripped
                ' operation description.
                If CdOperacao = 96 OrElse CdOperacao = 97 Then
                    .xProd = BriviLio.Valor.Comum.ValidarCampo.RemoveAcentos(Me.DsOperacao.Trim())
                Else
                    .xProd = item.NmProduto.Trim()
                End If


                If item.DsClassificacaoFiscal Is Nothing Then
                    Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem NCM no cadastro do produto")
                Else
                    If item.DsClassificacaoFiscal.Trim = "" Then Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem NCM no cadastro do produto")
                End If
                .NCM = item.DsClassificacaoFiscal
                If item.CdCfopItem Is Nothing Then
                    Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem CFOP")
                Else
                    If item.CdCfopItem.Trim = "" Then Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem CFOP")
                End If
                .CFOP = item.CdCfopItem
                .DsModeloNF = NFCapa.Modelo
                'controle do bico
                'abastecimento
                If item.CdAbastecimento > 0 AndAlso NFCapa.Modelo = "65" Then

                    .CdAbastecimento = item.CdAbastecimento
                    .nBico = CType(item.ObterAbastecimentoBO(False).CdBico, Int32)
                    .nBomba = CType(item.ObterAbastecimentoBO(False).NoBomba, Int32)
                    .nTanque = CType(item.ObterAbastecimentoBO(False).NoTanque, Int32)
                    .vEncIni = CType(Math.Round(item.ObterAbastecimentoBO(False).NoEncerranteFechamento - item.ObterAbastecimentoBO(False).QtLitros, 2), Decimal)
                    If .vEncIni <= 0 Then
                        .vEncIni = 1
                    End If
                    .vEncFin = CType(item.ObterAbastecimentoBO(False).NoEncerranteFechamento, Decimal)
                    If .vEncFin <= 0 Then
                        .vEncFin = 2
                    End If
                    'Verifica se é o primeiro item da nota
                    If _informacaoAdicional = String.Empty Then
                        _informacaoAdicional &= "nBico:" & .nBico & ",nBomba:" & .nBomba & ",nTanque:" & .nTanque & ",vEncIni:" & .vEncIni & ",vEncFin:" & .vEncFin
                    Else
                        _informacaoAdicional &= ";nBico:" & .nBico & ",nBomba:" & .nBomba & ",nTanque:" & .nTanque & ",vEncIni:" & .vEncIni & ",vEncFin:" & .vEncFin
                    End If

                End If

                .uCom = item.CdUnidade
                ' Convert.ToBoolean on a number is True for any non-zero value, so vDesc is set
                ' only when the item actually has a discount.
                If Convert.ToBoolean(item.VlDescontoItem) = True Then
                    .vDesc = item.VlDescontoItem
                End If


                .vUnCom = Math.Round(item.VlUnitVenda, 10)

                ' The product value is quantity times unit price, rounded to 2 places away from
                ' zero. For example, 3.5 x 4.99 = 17.465 becomes 17.47. The unit prices keep 10
                ' decimals and the quantities 4.
                .vProd = Math.Round(CType(item.QtUnidade * item.VlUnitVenda, Decimal), 2, MidpointRounding.AwayFromZero)
                .qCom = Math.Round(item.QtUnidade, 4)

                .uTrib = item.CdUnidade
                .qTrib = Math.Round(item.QtUnidade, 4)
                .vUnTrib = Math.Round(item.VlUnitVenda, 10)
                ' Products flagged as having no GTIN send "SEM GTIN". Otherwise the barcode must
                ' exist and be 8, 12, 13 or 14 characters long.
                .cEAN = item.ObterEAN13BO(False).CdCodBarras
                If item.ObterProdutoBO(False).IcSemGTIN = True Then
                    .cEAN = "SEM GTIN"
                Else

                    If .cEAN Is Nothing Then
                        Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem código de barras")
                    ElseIf Not (.cEAN.Length = 13 OrElse .cEAN.Length = 8 OrElse .cEAN.Length = 14 OrElse .cEAN.Length = 12) Then
                        Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está código de barras incorreto o tanho tem que 8,12,13 ou 14")
                    End If
                End If

                'Valida ANP 
                Dim cEANANP As Integer = item.ObterProdutoBO(False).CdProdutoANP
                ' An ANP code of 0 means the product has no fuel data. A non-zero code must have
                ' exactly 9 digits or the note is rejected.
                If Not cEANANP = 0 Then
                    If cEANANP.ToString.Length = 9 Then

                        .cProdANP = cEANANP

                        .descANP = item.ObterProdutoBO(False).NmProdutoANP

                    Else
                        Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem CdProdutoANP ou ele é Invalido ")
                    End If
                End If

                .indTot = 1
                ' Other expenses and freight are divided equally across items with no rounding
                ' here; for example, freight 10.00 over 3 items puts 3.333… on each.
                If Me.VlOutrasDespesas > 0 Then
                    .vOutro = Me.VlOutrasDespesas / _quantidadeDeItemNaNota
                End If


                If VlFrete > 0 Then
                    .vFrete = Me.VlFrete / _quantidadeDeItemNaNota
                End If

                '27 08 2020
                .ICMSCodigo = CType(item.NoSitTributaria.Substring(1), Int16)

                Select Case item.NoSitTributaria.Substring(0, 1)
                    Case "0"

                        .ICMSorig = 0
                    Case "1"

                        .ICMSorig = 1
                    Case "2"

                        .ICMSorig = 2
                    Case "3"

                        .ICMSorig = 3
                    Case "4"

                        .ICMSorig = 4
                    Case "5"

                        .ICMSorig = 5
                    Case "6"

                        .ICMSorig = 6
                    Case "7"

                        .ICMSorig = 7
                    Case "8"

                        .ICMSorig = 8
                    Case Else
                        Throw New Exception("O tipo de origem invalido : " & item.NoSitTributaria.Substring(0, 1).ToString())
                End Select

                .ICMSCST = item.NoSitTributaria.Substring(1)
                .ICMSvBC = item.VlBCIcmsItem
                
                ' The base reduction is the complement of the base percentage, so a base of 41.67%
                ' gives pRedBC 58.33.
                .ICMSpRedBC = Math.Round((100 - item.TxBaseCalculo), 4)
                .ICMSpICMS = item.TxIcms
                .ICMSvBCST = item.VlBCIcmsSTItem
                .pRedBC = Math.Round((100 - item.TxBaseCalculo), 4)

                ' The relief amount is the table value minus the ICMS base, times the ICMS rate.
                ' For example, quantity 2 at table price 50 with base 80 and rate 18 gives (100 -
                ' 80) x 0.18 = 3.6.
                .vICMSDeson = ((item.QtUnidade * item.VlUnitTabela) - (item.VlBCIcmsItem)) * (item.TxIcms / 100)

                ' The interstate rate is looked up only when there is a customer UF and it differs
                ' from the emitter's.
                If Not UfDest = String.Empty Then
                    If Not UfEmitente = UfDest Then
                        .ICMSUFDestpICMSInter = CType(Me._obterPorcentualDoEstado(UfDest), Decimal)
                    End If
                End If

                ' Every item needs a CEST of at least 7 trimmed characters, and a missing one
                ' throws even for products that may not need it.
                Dim _cest As String = item.ObterProdutoBO(False).CdCEST
                If Not _cest Is Nothing Then
                    If _cest.Trim.Length < 7 Then
                        Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está com o  CEST :" & _cest.Trim.ToString & " o mesmo é Invalido ")
                    Else
                        .CEST = _cest

                    End If
                Else
                    Throw New Exception("O produto de código : " & item.CdProduto.ToString() & " está sem CdCEST ou ele é Invalido ")
                End If

                ' The ST rate is derived from the item's ST value and base; for example, 18 / 100
                ' x 100 gives 18.00. If either value is zero the rate is 0, so no division takes
                ' place.
                If item.VlIcmsSTItem <> 0 And item.VlBCIcmsSTItem <> 0 Then
                    .ICMSpICMSST = Math.Round(item.VlIcmsSTItem / item.VlBCIcmsSTItem * 100, 2, MidpointRounding.AwayFromZero)
                Else
                    .ICMSpICMSST = 0
                End If

                .ICMSvICMSST = item.VlIcmsSTItem
                .ICMSvICMS = item.VlIcmsItem

                ' PIS and COFINS share the item's NoCstSaida as CST, and any rate above 100 is
                ' rejected as a setup error.
                .COFINSCST = item.NoCstSaida
                .COFINSvBC = item.VlBaseCalculoCofins

                If item.TxAliquotaCofins > 100 Then
                    Throw New Exception("Existe uma inconsistência no cadastro da tabela EmpresaUsuaria o valor do Tx_Cofins é :" & item.TxAliquotaCofins.ToString())
                End If
                .COFINSpCOFINS = item.TxAliquotaCofins
                .COFINSvCOFINS = item.VlCofins
                .PISCST = item.NoCstSaida
                .PISvBC = item.VlBaseCalculoPIS
                If item.TxAliquotaPIS > 100 Then
                    Throw New Exception("Existe uma inconsistência no cadastro da tabela EmpresaUsuaria o valor do Tx_Pis é :" & item.TxAliquotaPIS.ToString())
                End If
                .PISpPIS = item.TxAliquotaPIS
                .PISvPIS = item.VlPIS
                ' Operations 30, 31, 32, 35, 98, 99 and 100 with a positive IPI value send CST 99
                ' with the value, rate, quantity and unit value, each set only when non-zero.
                ' Every other item sends CST 53 with no amounts.
                .IPIcEnq = 999
                If ((Me.CdOperacao = 31 OrElse Me.CdOperacao = 30 OrElse Me.CdOperacao = 32 OrElse Me.CdOperacao = 35 OrElse Me.CdOperacao = 98 OrElse Me.CdOperacao = 99) OrElse Me.CdOperacao = 100) And item.VlIPIItem > 0 Then
                    .IPICST = "99"
                    If item.VlIPIItem <> 0 Then
                        .IPIvIPI = item.VlIPIItem
                    End If

                    If item.TxIPIItem <> 0 Then
                        .IPIpIPI = item.TxIPIItem
                    End If

                    If item.QtUnidade <> 0 Then
                        .IPIqUnid = item.QtUnidade
                    End If

                    If item.VlIPIItem <> 0 Then
                        .IPIvUnid = item.VlIPIItem
                    End If
                Else

                    .IPICST = "53"

                End If
                .indEscala = "S"


            End With
            NFCapa.NFIten.Add(_itemNota)
        Next

        ' " ;" plus the fuel data is appended even when there is no fuel data. The result is then
        ' cut to 499 characters, which is tighter than the earlier 5000 cap.
        NFCapa.DsInformacaoAdicional &= " ;" & _informacaoAdicional

        If NFCapa.DsInformacaoAdicional.Length > 500 Then
            Dim _informacaoAdicionalAux As String = NFCapa.DsInformacaoAdicional.Substring(0, 499)
            NFCapa.DsInformacaoAdicional = _informacaoAdicionalAux
        End If


        Dim idDest As Int32

        ' Model 65 is always internal (idDest 1). Other models decide from the first digit of the
        ' first item's CFOP only: "5102" gives 1, "6102" gives 2, and any other first digit
        ' throws. With no items, NFIten(0) would fail here.
        If NFCapa.Modelo = "65" Then
            idDest = CType(1, Int32)
        ElseIf NFCapa.NFIten(0).CFOP.Substring(0, 1) = "5" Then
            idDest = CType(1, Int32)
        ElseIf NFCapa.NFIten(0).CFOP.Substring(0, 1) = "6" Then
            idDest = CType(2, Int32)
        Else
            Throw New Exception("Erro ao obter idDest no CFOP o valor inicial é :" & NFCapa.NFIten(0).CFOP.Substring(0, 1).ToString())
        End If


        Dim _listaDePagamento As New List(Of Comum.FormaDePagamentoVO)
        NFCapa.Pagamento = New Generic.List(Of Model.NFPagamento)

        ' Returns (30, 98, 99) and adjustments (36) carry a single "no payment" entry holding the
        ' net total, and they skip both the invoice and the stored payment forms.
        If Me.CdOperacao = 30 OrElse Me.CdOperacao = 36 OrElse Me.CdOperacao = 98 OrElse Me.CdOperacao = 99 Then  'Devolução ou ajuste: sem pagamento
            Dim _tipoPagamento As Model.NFPagamento
            _tipoPagamento = New Model.NFPagamento
            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v90SemPagamento)
            _tipoPagamento.vPag = Me.VlTotalLiquido
            NFCapa.Pagamento.Add(_tipoPagamento)
        Else

            ' A duplicate is created only for NFeEmissaoPropria notes with a non-zero total. Its
            ' number is the receivable code when there is one, otherwise the note number. It
            ' carries no due date for operation 92, and its value is the net total, not VlTotal.
            If Me.VlTotal <> 0 AndAlso Me.CdTipoNF = Comum.Enumerador.TipoNF.NFeEmissaoPropria Then    'Gera duplicata quando há valor e o tipo da nota é 103
                NFCapa.Fatura = New Model.NFCobranca

                NFCapa.Fatura.Duplicatas = New List(Of Model.dup)
                Dim _dup As Model.dup
                _dup = New Model.dup
                If Me.CdContaAReceber = 0 Then
                    _dup.nDup = Me.NoNota
                Else
                    _dup.nDup = Me.CdContaAReceber
                End If

                If Me.CdOperacao = 92 Then
                    _dup.dVenc = Nothing
                Else
                    _dup.dVenc = Me.DtVencimento
                End If

                If Not Me.VlTotal = Nothing AndAlso Me.VlTotal <> 0 Then
                    _dup.vDup = Me.VlTotalLiquido
                Else
                    Throw New Exception("O valor total da nota  : " & Me.NoNota.ToString() & " está com valor 0 ")
                End If

                NFCapa.Fatura.Duplicatas.Add(_dup)
            End If

            ' Payment forms are read by company, note type and note number. Each positive entry
            ' becomes a payment whose NoFormaPagamentoNfe must be 1–5, 15 or 99, or the note
            ' throws.
            _listaDePagamento = Me._obterFormaDePagamento(Me.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota)

            For Each _pagamento As FormaDePagamentoVO In _listaDePagamento
                'Preenchimento de Pagamento

                Dim _tipoPagamento As Model.NFPagamento
                _tipoPagamento = New Model.NFPagamento

                With _pagamento

                    If .VlPagamento > 0 Then
                        If .NoFormaPagamentoNfe = 1 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v01Dinheiro)

                        ElseIf .NoFormaPagamentoNfe = 2 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v02Cheque)

                        ElseIf .NoFormaPagamentoNfe = 3 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v03CartaoDeCredito)

                        ElseIf .NoFormaPagamentoNfe = 4 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v04CartaoDeDebito)

                        ElseIf .NoFormaPagamentoNfe = 5 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v05CreditoLoja)

                        ElseIf .NoFormaPagamentoNfe = 15 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v15NaoReconhecido)

                        ElseIf .NoFormaPagamentoNfe = 99 Then

                            _tipoPagamento.tPag = Me._obterTipoPagamentoNFC(Comum.Enumerador.NoTipoPagamentoNfC.v99ApresentandoErro)

                        Else
                            Throw New Exception("Não existe valor no campo No_FormaPagamentoNfe da tabela Tipo Recebimento ou valor esta errado")
                        End If


                        ' Sale type 12 sends the payment rounded to 2 places. Every other type
                        ' sends the payment as recorded, unrounded.
                        If Me.CdTipoVenda = 12 Then
                            _tipoPagamento.vPag = Math.Round(.VlPagamento, 2, MidpointRounding.AwayFromZero)
                        Else
                            _tipoPagamento.vPag = .VlPagamento
                        End If


                        ' Credit and debit card payments also need an integration type and an
                        ' acquirer CNPJ containing digits. The brand is mapped through
                        ' _obterBandeiraCartaoNFC, and an empty authorisation code is sent as
                        ' "111".
                        If .NoFormaPagamentoNfe = 3 OrElse .NoFormaPagamentoNfe = 4 Then

                            If .NoTipoIntegracaoRecebimento = Nothing Then
                                Throw New Exception("Não existe valor no campo No_TipoIntegracaoRecebimento da tabela Tipo Recebimento ou valor esta errado")
                            End If

                            _tipoPagamento.card.tpIntegra = .NoTipoIntegracaoRecebimento

                            If ParaString.RetirarCaracteresNaoNumericos(_pagamento.CdCgcCpf) = String.Empty Then
                                Throw New Exception("Não foir encontrado CNPJ para a administradora de cartão de codigo : " & .CdAdministradoraCartao.ToString() & " na tabela pessoa")
                            End If
                            _tipoPagamento.card.CNPJ = _pagamento.CdCgcCpf

                            _tipoPagamento.card.tBand = Me._obterBandeiraCartaoNFC(_pagamento.NoTipoBandeiraNfe)
                            If .DsAutorizacao = String.Empty Then
                                _tipoPagamento.card.cAut = "111"
                            Else
                                _tipoPagamento.card.cAut = _pagamento.DsAutorizacao
                            End If

                        End If
                        NFCapa.Pagamento.Add(_tipoPagamento)

                    Else    'Gera valor do Troco
                        ' An entry with a zero or negative amount becomes a change (troco) line,
                        ' rounded to 2 places away from zero, instead of a payment.
                        _tipoPagamento.vlTroco = Math.Round(_pagamento.VlPagamento, 2, MidpointRounding.AwayFromZero)
                        NFCapa.Pagamento.Add(_tipoPagamento)
                    End If
                End With
            Next
        End If

        ' The certificate text is required before the TNFe is built, because the TNFe receives it
        ' along with two tokens, idDest and the flag that controls the interstate ICMS sharing
        ' group.
        If Contexto.CertificadoBO.DsCertificado = Nothing Then
            Throw New Exception("Não foi encontrado valor no campo DsCertificado na tabela Certificado")
        End If

        Dim tnfe As New BriviLio.ValorNFe.XML.TNFe(NFCapa, Contexto.CertificadoBO.DsCertificado, idDest, Contexto.IcNaoGerarGrupoPartilhaICMSUFDestino, Contexto.CertificadoBO.DsToken1, Contexto.CertificadoBO.DsToken2)

        Dim enviNFe = New TEnviNFe

        With enviNFe
            ' The batch is marked synchronous and holds exactly one note, the TNFe just built.
            .indSinc = BriviLio.ValorNFe.XML.TEnviNFeIndSinc._1__Sim
            ReDim .NFe(0)
            .NFe(0) = tnfe
        End With
        Try
            ' The file is named after the access key with its "NFe" prefix removed, under
            ' XmlOffLine in the shared folder. The offline status 3 is recorded only after the
            ' save returns, and _consultar then reloads the note. The online send records nothing
            ' here; _enviarParaSefazOffLine records its answer.
            IO.Directory.CreateDirectory(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine")
            ' Salvar also receives the open connection and the note's company, type and number.
            ' NFeGerada is handed back only after the save returns, so a failed save never exposes
            ' a half-saved note.
            tnfe.Salvar(BriviLio.Valor.Comum.Constante.CAMIMHO_ARQUIVOS_COMUNS & "\XmlOffLine\" & tnfe.infNFe.Id.Replace("NFe", "") & ".xml", BDados.Conexao, CdPessoaUsuaria, CdTipoNF, Me.NoNota)
            NFeGerada = tnfe

            If Not IcEnviarOnLine Then
                ' Status 3 is stored with the access key and without the "NFe" prefix, so it
                ' matches the saved file name.
                Me._atualizarAndamentoNotaDeSaida(Contexto.CdPessoaUsuaria, Me.CdTipoNF, Me.NoNota, "A NFC-e foi feita no modo Off-Line", False, 3, tnfe.infNFe.Id.Replace("NFe", ""), "", Comum.Enumerador.StatusNFE.Normal, -1, Now, False, "")

                Me._consultar()
            End If
            _situacao = True
        Catch ex As Exception
            Throw ex
        End Try


        Return _situacao
    End Function

End Class
