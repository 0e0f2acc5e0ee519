Imports System.IO
Imports System.Text
Imports BriviLio.Valor
Imports BriviLio.Valor.Comum
Imports Xunit

''' <summary>
''' Jobs of the back-office screens on the stand-in database (nozzle releases, TEF
''' transactions, OFX statements, bank slips).
''' </summary>
<Collection("Banco")>
Public Class BackOfficeTestes

    Private ReadOnly Banco As BancoFixture

    Public Sub New(ByVal Banco As BancoFixture)
        Me.Banco = Banco
    End Sub

    ''' <summary>
    ''' Each received fuelling becomes a saved release, whose code is returned.
    ''' </summary>
    <Fact>
    Public Sub SalvarLiberacaoBicoGravaALiberacao()
        Dim BP As New LiberacaoBicoBP(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario())
        Dim Abastecimento As New AbastecimentoTWCVO With {.DsBico = "7", .DsIdentificacaoRFIDFrentista = "000123", .DsIdentificacaoRFIDVeiculo = "456",
            .CdVeiculo = 12, .CdFuncionario = 3, .CdCliente = 4, .NoHodometro = 1234, .QtVolume = 20.5D, .VlTotalAbastecer = 120.75D, .VlLimite = 500D, .VlSaldo = 379.25D}

        Dim CdLiberacaoBico As Integer = BP.SalvarLiberacaoBico(New List(Of AbastecimentoTWCVO) From {Abastecimento})

        Assert.NotEqual(0, CdLiberacaoBico)
        Dim Lida As LiberacaoBicoBO = Assert.Single(BP.Consultar(CdLiberacaoBico:=CdLiberacaoBico))
        Assert.Equal(CByte(7), Lida.CdBico)
        Assert.Equal("123", Lida.DsIdentificadorRFIDFrentista)
        Assert.Equal("12", Lida.CdVeiculo)
        Assert.Equal(1234, Lida.NoKm)
        Assert.Equal(120.75D, Lida.VlTotal)
    End Sub

    ''' <summary>
    ''' A fuelling held by a TEF transaction answers True, another one False.
    ''' </summary>
    <Fact>
    Public Sub AbastecimentoEmUmaTransacaoTEF()
        Banco.Executar("INSERT INTO TransacaoTEF (Cd_PessoaUsuaria, No_TransacaoTEF, Cd_Abastecimento) VALUES (1, 1900, 77)")
        Dim BP As New TransacaoTEFBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())

        Assert.True(BP.VerificarSeAbastecimentoJaEstaEmUmaTransacao(1, 77))
        Assert.False(BP.VerificarSeAbastecimentoJaEstaEmUmaTransacao(1, 78))
    End Sub

    ''' <summary>
    ''' A bank's SGML statement in code page 1252 with one transaction, and the XML form
    ''' (UTF-8) with two, are stored with their amounts and texts.
    ''' </summary>
    <Fact>
    Public Sub SalvarArquivoOFXGravaOsLancamentos()
        Banco.Executar("INSERT INTO Banco (Cd_Banco, Nm_Banco) VALUES (1, 'BANCO DO BRASIL')")
        Banco.Executar("INSERT INTO ConBan (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta) VALUES (1, 1, 1234, 123456)")
        ' The tests' user may look bank accounts up (read again from its row).
        Banco.Executar("UPDATE Usuario SET FlCConBan_C = '1' WHERE Cd_PessoaUsuaria = 1 AND Cd_Usuario = 1")
        Contexto.UsuarioBO = Nothing
        Dim Conta As String = "<BANKACCTFROM>" & vbLf & "<BANKID>001" & vbLf & "<ACCTID>12345-6" & vbLf & "<ACCTTYPE>CHECKING" & vbLf & "</BANKACCTFROM>" & vbLf
        Dim Sgml As String = Path.Combine(Banco.Pasta, "extrato.ofx")
        File.WriteAllText(Sgml, "OFXHEADER:100" & vbLf & "DATA:OFXSGML" & vbLf & "VERSION:102" & vbLf & "SECURITY:NONE" & vbLf & "ENCODING:USASCII" & vbLf &
            "CHARSET:1252" & vbLf & "COMPRESSION:NONE" & vbLf & "OLDFILEUID:NONE" & vbLf & "NEWFILEUID:NONE" & vbLf & vbLf &
            "<OFX>" & vbLf & "<BANKMSGSRSV1>" & vbLf & "<STMTTRNRS>" & vbLf & "<TRNUID>1" & vbLf & "<STMTRS>" & vbLf & "<CURDEF>BRL" & vbLf & Conta &
            "<BANKTRANLIST>" & vbLf & "<STMTTRN>" & vbLf & "<TRNTYPE>DEBIT" & vbLf & "<DTPOSTED>20240505120000[-3:BRT]" & vbLf & "<TRNAMT>-35.5" & vbLf &
            "<FITID>A1" & vbLf & "<CHECKNUM>778" & vbLf & "<MEMO>Depósito em cheque" & vbLf & "</STMTTRN>" & vbLf & "</BANKTRANLIST>" & vbLf &
            "</STMTRS>" & vbLf & "</STMTTRNRS>" & vbLf & "</BANKMSGSRSV1>" & vbLf & "</OFX>" & vbLf, Encoding.GetEncoding(1252))
        Dim Xml As String = Path.Combine(Banco.Pasta, "extrato.xml.ofx")
        File.WriteAllText(Xml, "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<?OFX OFXHEADER=""200"" VERSION=""211""?>" & vbLf &
            "<OFX><BANKMSGSRSV1><STMTTRNRS><STMTRS><BANKACCTFROM><BANKID>001</BANKID><ACCTID>12345-6</ACCTID></BANKACCTFROM><BANKTRANLIST>" &
            "<STMTTRN><TRNTYPE>CREDIT</TRNTYPE><DTPOSTED>20240506</DTPOSTED><TRNAMT>1200,00</TRNAMT><FITID>B1</FITID><REFNUM>55</REFNUM><MEMO>TED+DOC Crédito</MEMO></STMTTRN>" &
            "<STMTTRN><TRNTYPE>FEE</TRNTYPE><DTPOSTED>20240507</DTPOSTED><TRNAMT>-8.9</TRNAMT><FITID>B2</FITID><MEMO>Tarifa</MEMO></STMTTRN>" &
            "</BANKTRANLIST></STMTRS></STMTTRNRS></BANKMSGSRSV1></OFX>" & vbLf, New UTF8Encoding(False))
        Dim BP As New ExtratoOFXBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.SalvarArquivoOFX(Sgml)
        BP.SalvarArquivoOFX(Xml)

        Dim Lancamentos As List(Of ExtratoOFXBO) = BP.Consultar(CdBanco:=1, CdPessoaUsuaria:=1).OrderBy(Function(L) L.DtTransacao).ToList()
        Assert.Equal({"DEBIT", "CREDIT", "FEE"}, Lancamentos.Select(Function(L) L.DsTipoTransacao))
        Assert.Equal({-35.5D, 1200D, -8.9D}, Lancamentos.Select(Function(L) L.VlTransacao))
        Assert.Equal({"DEPOSITO EM CHEQUE", "TED+DOC CREDITO", "TARIFA"}, Lancamentos.Select(Function(L) L.DsHistorico))
        Assert.Equal({New Date(2024, 5, 5), New Date(2024, 5, 6), New Date(2024, 5, 7)}, Lancamentos.Select(Function(L) L.DtTransacao))
        Assert.Equal({778L, 55L, 0L}, Lancamentos.Select(Function(L) L.NoDocumento))
        Assert.All(Lancamentos, Sub(L) Assert.Equal(123456, L.CdConta))
    End Sub

    ''' <summary>
    ''' An Itaú slip (portfolio 109) of a receivable comes out as its PDF, with the typed
    ''' line worked out by the FEBRABAN rules, and as a CNAB 400 remittance file; paid, its write-off
    ''' shows in the account's list of entries as a credit (type 99).
    ''' </summary>
    <Fact>
    Public Sub GerarBoletoItau()
        For Each Comando As String In {
            "INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf, Nm_Logradouro, No_Imovel, Cd_Ep, Cd_UF, Cd_Cidade, Cd_Bairro) VALUES (1920, 'TRANSPORTES ALFA LTDA', '22333444000155', 'AV DO CAMINHAO', 2000, '01002000', 35, 3550308, 1)",
            "INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_GrupoTipoRecebimento, Cd_TipoRecebimento, Nm_TipoRecebimento, Fl_AceitarValorPositivo, Fl_AceitarDataAtual) VALUES (1, 7, 3, 'BOLETO', 1, 1)",
            "INSERT INTO TipoContaAReceber (Cd_TipoContaAReceber, Nm_ContaReceber, Ic_GeraDebitoContaBanco) VALUES (191, 'DM DUPLICATA', 0), (192, 'CHEQUE DEVOLVIDO', 1)",
            "INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Cd_TipoContaAReceber, Cd_CarCob, Cd_Origem, Cd_Funcionario, Vl_Debito, Vl_Saldo, No_SituacaoPagamento, Dt_Emissao, Dt_Lanc, Dt_Vencimento) VALUES (1, 4521, 1920, 191, 1, 1, 1, 250, 250, 1, '2025-06-01', '2025-06-01', '2025-06-30')",
            "INSERT INTO ConBan (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta, Dv_Conta, Cd_ConBan) VALUES (1, 341, 1234, 56789, '7', 1901)",
            "INSERT INTO CarteiraBoleto (Cd_PessoaUsuaria, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_CarteiraBoleto, Nm_CarteiraBoleto, Ds_NumeroConvenio, Ds_PrimeiraInstrucaoBoleto, Ds_SegundaInstrucaoBoleto, Ds_LocalPagamento, Ic_GerarMensagemVariavelRemessa, Tx_DeJurosAposVencimento, Tx_DeMultaAposVencimento) VALUES (1, 341, 1234, 56789, 109, 'ITAU 109', '123456', 'JUROS DE', 'MULTA DE', 'PAGAVEL EM QUALQUER BANCO', 0, 3, 2)",
            "INSERT INTO Boleto (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_CarteiraBoleto, Dt_GeracaoBoleto, Dt_Vencimento, Ds_NossoNumero, Ds_Documento, No_Situacao, No_AndamentoBoleto, Ic_Aceite) VALUES (1, 4521, 341, 1234, 56789, 109, '2025-06-01', '2025-06-30', '00004521', '0000004521', 1, 1, 0)"}
            Banco.Executar(Comando)
        Next
        Directory.CreateDirectory(Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Boleto"))
        Dim BP As New BoletoBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())
        Dim Remessa As String = Path.Combine(Banco.Pasta, "remessa.rem")

        Using Arquivo As New FileStream(Remessa, FileMode.Create)
            Assert.True(BP.Gerar(BP.Consultar(CdContaAReceber:=4521, CdPessoaUsuaria:=1), Arquivo))
        End Using

        Dim Texto As New ProcessStartInfo("pdftotext", """" & Path.Combine(Constante.CAMIMHO_ARQUIVOS_COMUNS, "Boleto", "0000004521.pdf") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Assert.Contains("34191.09008 00452.131238 45678.970000 5 11280000025000", Process.Start(Texto).StandardOutput.ReadToEnd())
        Dim Linhas As String() = File.ReadAllLines(Remessa)
        Assert.All(Linhas, Sub(L) Assert.Equal(400, L.Length))
        Assert.StartsWith("01REMESSA01COBRANCA", Linhas(0))
        ' Detail: agency, account and its digit, "nosso número", portfolio, due date and amount.
        Assert.Equal("123400567897", Linhas(1).Substring(17, 12))
        Assert.Equal("00004521", Linhas(1).Substring(62, 8))
        Assert.Equal("109", Linhas(1).Substring(83, 3))
        Assert.Equal("3006250000000025000341", Linhas(1).Substring(120, 22))
        Assert.StartsWith("9", Linhas.Last())

        ' A second batch on the same BP: its remittance holds its own slip only, not the first batch's again.
        Banco.Executar("INSERT INTO ContaAReceber (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Pessoa, Cd_TipoContaAReceber, Cd_CarCob, Cd_Origem, Cd_Funcionario, Vl_Debito, Vl_Saldo, No_SituacaoPagamento, Dt_Emissao, Dt_Lanc, Dt_Vencimento) VALUES (1, 1921, 1920, 191, 1, 1, 1, 120, 120, 1, '2025-06-01', '2025-06-01', '2025-07-10')")
        Banco.Executar("INSERT INTO Boleto (Cd_PessoaUsuaria, Cd_ContaAReceber, Cd_Banco, Cd_Agencia, Cd_Conta, Cd_CarteiraBoleto, Dt_GeracaoBoleto, Dt_Vencimento, Ds_NossoNumero, Ds_Documento, No_Situacao, No_AndamentoBoleto, Ic_Aceite) VALUES (1, 1921, 341, 1234, 56789, 109, '2025-06-01', '2025-07-10', '00001921', '0000001921', 1, 1, 0)")
        Dim Remessa2 As String = Path.Combine(Banco.Pasta, "remessa2.rem")
        Using Arquivo As New FileStream(Remessa2, FileMode.Create)
            Assert.True(BP.Gerar(BP.Consultar(CdContaAReceber:=1921, CdPessoaUsuaria:=1), Arquivo))
        End Using
        Dim Detalhes As String() = File.ReadAllLines(Remessa2).Where(Function(L) L.StartsWith("1")).ToArray()
        Assert.Equal({"00001921"}, Detalhes.Select(Function(L) L.Substring(62, 8)))

        ' The slip paid (written off from the bank's return) is a credit in its account, and a
        ' returned cheque debited in the same account a debit; the account's list shows both. (The slip's
        ' receivable is of a DM type: saving a receivable of another type that debits nothing drops its entry.)
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), 1)
        Contexto.ObterParametroBoletoBO(Enumerador.ModuloSistema.PRINCIPAL, BancoFixture.Usuario(), 1)
        Assert.Empty(BP.BaixarContaAReceberIncluirRecebimento(1, 4521, 1234, "56789", 250D, 250D, 0, 0, 0, 0, 0))
        Dim Contas As New ContaAReceberBP(Enumerador.ModuloSistema.CONTAS, BancoFixture.Usuario())
        Dim Cheque As ContaAReceberBO = Contas.Novo()
        With Cheque
            .CdPessoaUsuaria = 1 : .CdPessoa = 1920 : .CdTipoContaAReceber = 192 : .CdCarCob = 1 : .CdOrigem = 1 : .CdFuncionario = 1
            .CdBancoContrapartida = 341 : .CdAgenciaContrapartida = 1234 : .CdContaContrapartida = 56789
            .DtEmissao = New Date(2025, 6, 2) : .DtLanc = .DtEmissao : .DtVencimento = .DtEmissao : .VlDebito = 80D : .VlSaldo = 80D
        End With
        Contas.Incluir(Cheque)
        Dim Lancamentos As List(Of LanCcBancariaBO) = New LanCcBancariaBP(Enumerador.ModuloSistema.VALOR_SISTEMAS_GESTAO_CONTABIL, BancoFixture.Usuario()).ConsultarLancamentoBancarioConciliacao(1, 1901, Nothing, Nothing, "", 0, False)
        Assert.Equal({"CRED. EM CONTA", "DEBITO EM CONTA"}, Lancamentos.Select(Function(L) L.NmTipoLanCcBancaria))
        Assert.Equal({250D, -80D}, Lancamentos.Select(Function(L) CDec(L.VlLancamento)))
    End Sub

    ''' <summary>
    ''' An address looked up by a CEP the database does not know yet (CEPBP.ObterEnderecoPeloCEP)
    ''' is stored with the street name after its type, without the type and without a leading space.
    ''' </summary>
    <Fact>
    Public Sub EnderecoPeloCEPGravaONomeDoLogradouro()
        Banco.Executar("INSERT INTO TipoLogradouro (Cd_TipoLogradouro, Ds_AbreviadoTipoLogradouro, Nm_TipoLogradouro) VALUES (1930, 'AV', 'AVENIDA')")
        Dim BP As New CEPBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        BP.ObterEnderecoPeloCEP("01930-000", "SP", "SAO PAULO", "CENTRO", "AVENIDA BRIGADEIRO LUIS ANTONIO")

        Dim Cep As CEPBO = BP.Obter("01930-000")
        Assert.Equal("BRIGADEIRO LUIS ANTONIO", Cep.NmLogradouro)
        Assert.Equal(1930, Cep.CdTipoLogradouro)
    End Sub

    ''' <summary>
    ''' A stored computer is found by its company, name and series (ComputadorBP.ObterComputador).
    ''' </summary>
    <Fact>
    Public Sub ObterComputadorPeloNomeESerie()
        Banco.Executar("INSERT INTO Computador (Cd_PessoaUsuaria, Nm_Computador, Ds_Serie) VALUES (1, 'CAIXA19', 'HD1900')")

        Dim Computador As ComputadorBO = New ComputadorBP(Enumerador.ModuloSistema.cPontoDeVenda, BancoFixture.Usuario()).ObterComputador(1, "CAIXA19", "HD1900")

        Assert.Equal("CAIXA19", Computador?.NmComputador)
    End Sub

    ''' <summary>
    ''' A result centre loaded, renamed and saved in edit mode keeps its new name (its own
    ''' checksum, not the Kardex's, tells whether it is out of date).
    ''' </summary>
    <Fact>
    Public Sub AlterarCentroDeResultadoCarregado()
        Dim BP As New CentroDeResultadoBP(Enumerador.ModuloSistema.PDV, BancoFixture.Usuario())
        Dim Centro As CentroDeResultadoBO = BP.Novo()
        Centro.CdCentroDeResultado = 1900 : Centro.CdPessoaUsuaria = 1 : Centro.NmCentroDeResultado = "PISTA"
        BP.Incluir(Centro)

        Dim Carregado As CentroDeResultadoBO = BP.Obter(1900, 1)
        Carregado.NmCentroDeResultado = "CONVENIENCIA"
        Carregado.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
        BP.Alterar(Carregado)

        Assert.Equal("CONVENIENCIA", BP.Obter(1900, 1).NmCentroDeResultado)
    End Sub

    ''' <summary>
    ''' The daily routine of one company (EmpresaUsuariaBP.RotinaDiaria) zeroes the average
    ''' sales only of its own products, and saving its run date keeps the company's other settings.
    ''' </summary>
    <Fact>
    Public Sub RotinaDiariaAfetaSoAEmpresaEMantemAsConfiguracoes()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf, No_TipoPessoa) VALUES (1901, 'POSTO FILIAL LTDA', '11222333000262', 2)")
        Banco.Executar("INSERT INTO EmpresaUsuaria (Cd_PessoaUsuaria, Cd_AtividadeEconomica, Ds_MensagemPDV, Qt_DiasPermitidoAbrirCaixaAntigo) VALUES (1901, '4731800', 'OBRIGADO', 3)")
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Qt_Venda) VALUES (1, 1901, 'ARLA 32', 4.5)")
        Contexto.ObterEmpresaUsuariaBO(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario(), 1)
        Dim DsMensagem As String = ""

        Assert.True(New EmpresaUsuariaBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario()).RotinaDiaria(1901, DsMensagem), DsMensagem)

        Assert.Equal(4.5D, New ProdutoBP(Enumerador.ModuloSistema.Comercio, BancoFixture.Usuario()).Obter(1, 1901).QtVenda)
        Assert.Equal(3, New EmpresaUsuariaBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario()).Obter(1901).QtDiasPermitidoAbrirCaixaAntigo)
    End Sub

    ''' <summary>
    ''' A new customer group (GrupoClienteBP.Incluir) returns the code it was given.
    ''' </summary>
    <Fact>
    Public Sub IncluirGrupoClienteRetornaOCodigo()
        Dim BP As New GrupoClienteBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())
        Dim Grupo As GrupoClienteBO = BP.Novo()
        Grupo.NmGrupoCliente = "FROTAS 19"

        Dim CdGrupoCliente As Integer = BP.Incluir(Grupo)

        Assert.NotEqual(0, CdGrupoCliente)
        Assert.Equal("FROTAS 19", BP.Obter(CdGrupoCliente).NmGrupoCliente)
    End Sub

    ''' <summary>
    ''' A courier is looked up by tax number within the given company only
    ''' (EntregadorBP.ObteEntregadorPeloCdCgcCpf).
    ''' </summary>
    <Fact>
    Public Sub EntregadorPeloCpfSoDaEmpresa()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, Cd_CgcCpf, No_TipoPessoa) VALUES (1940, 'MOTOBOY FILIAL', '19401940194', 1)")
        Banco.Executar("INSERT INTO Entregador (Cd_Entregador, Cd_PessoaUsuaria) VALUES (1940, 1902)")
        ' The tests' user may look couriers up (read again from its row).
        Banco.Executar("UPDATE Usuario SET FlMEntregador_C = '1' WHERE Cd_PessoaUsuaria = 1 AND Cd_Usuario = 1")
        Contexto.UsuarioBO = Nothing
        Dim BP As New EntregadorBP(Enumerador.ModuloSistema.MatrizEntregadores, BancoFixture.Usuario())

        Assert.Null(BP.ObteEntregadorPeloCdCgcCpf(1, "19401940194"))
        Assert.Equal(1902, BP.ObteEntregadorPeloCdCgcCpf(1902, "19401940194")?.CdPessoaUsuaria)
    End Sub

    ''' <summary>
    ''' An integration entry saved with no edit mode (IntegracaoBP.Salvar) updates the stored row of its
    ''' id, also when that row has no key text (NULL) or an empty one, instead of adding another.
    ''' </summary>
    <Fact>
    Public Sub SalvarIntegracaoExistenteSemChaveAtualizaALinha()
        Banco.Executar("INSERT INTO Integracao (Id_Integracao, Ds_Evento, Nm_Tabela, Ds_Chave) VALUES (1950, 'A', 'NotaSaida', NULL), (1951, 'A', 'NotaSaida', '')")
        Dim BP As New IntegracaoBP(Enumerador.ModuloSistema.ValorFISCAL, BancoFixture.Usuario())

        Try
            For Each IdIntegracao As Integer In {1950, 1951}
                Dim Integracao As IntegracaoBO = BP.Novo()
                Integracao.IdIntegracao = IdIntegracao
                Integracao.DsEvento = "B"
                Integracao.NmTabela = "NotaSaida"
                BP.Salvar(Integracao)
            Next

            Assert.Equal({"B"}, BP.Consultar(1950).Select(Function(I) I.DsEvento))
            Assert.Equal({"B"}, BP.Consultar(1951).Select(Function(I) I.DsEvento))
        Finally
            ' The queue is the sync's (IntegracaoFirebirdTestes sends it all and expects it empty).
            Banco.Executar("DELETE FROM Integracao WHERE Id_Integracao IN (1950, 1951)")
        End Try
    End Sub

    ''' <summary>
    ''' A sync log entry included with its id (LogSincronizacaoBP.Incluir) is stored with the database
    ''' user, the row checksum and the sync hour, and its id is returned.
    ''' </summary>
    <Fact>
    Public Sub IncluirLogDeSincronizacaoGravaERetornaOId()
        Dim BP As New LogSincronizacaoBP(Enumerador.ModuloSistema.Administrativo, BancoFixture.Usuario())
        Dim Log As LogSincronizacaoBO = BP.Novo()
        Log.IdSincronizacao = 1970
        Log.DsChave = "1;30"
        Log.DsEvento = "A"
        Log.NmTabela = "Produto"
        Log.HrSincronizacao = #5/31/2024 10:00:00 AM#
        Log.NmUsuarioDB = "POSTO"
        Log.NoBinaryChecksum = 123
        Log.HrSincronizou = #5/31/2024 10:05:00 AM#

        Try
            Assert.Equal(1970, BP.Incluir(Log))

            Dim Lido As LogSincronizacaoBO = Assert.Single(BP.Consultar(IdSincronizacao:=1970))
            Assert.Equal({"POSTO", "123", "10:05"}, {Lido.NmUsuarioDB, Lido.NoBinaryChecksum.ToString, Lido.HrSincronizou.ToString("HH:mm")})
        Finally
            Banco.Executar("DELETE FROM LogSincronizacao WHERE Id_Sincronizacao = 1970")
        End Try
    End Sub

    ''' <summary>
    ''' A fiscal memory tax rate saved with no edit mode (MFDAliquotasBP.Salvar) updates the stored row
    ''' of its id, also when that row's rate is NULL or empty, instead of adding another.
    ''' </summary>
    <Fact>
    Public Sub SalvarAliquotaExistenteSemTaxaAtualizaALinha()
        Banco.Executar("INSERT INTO MFDAliquotas (IDCodAliquota, Aliquota, Indice, Tipo) VALUES (1960, NULL, 1, 0), (1961, '', 2, 0)")
        Dim BP As New MFDAliquotasBP(Enumerador.ModuloSistema.WINDOWS, BancoFixture.Usuario())

        Try
            For Each IDCodAliquota As Integer In {1960, 1961}
                Dim Aliquota As MFDAliquotasBO = BP.Novo()
                Aliquota.IDCodAliquota = IDCodAliquota
                Aliquota.Aliquota = "1800"
                BP.Salvar(Aliquota)
            Next

            Assert.Equal({"1800"}, BP.Consultar(1960).Select(Function(A) A.Aliquota))
            Assert.Equal({"1800"}, BP.Consultar(1961).Select(Function(A) A.Aliquota))
        Finally
            Banco.Executar("DELETE FROM MFDAliquotas WHERE IDCodAliquota IN (1960, 1961)")
        End Try
    End Sub

    ''' <summary>
    ''' A nota fiscal layout field included with no field name (LayOutCamposNotaFiscalSaidaBP.Incluir) is
    ''' refused with the validation error that lists the name as required.
    ''' </summary>
    <Fact>
    Public Sub IncluirCampoDeLayoutSemNomeRecusaComErroDeValidacao()
        Dim BP As New LayOutCamposNotaFiscalSaidaBP(Enumerador.ModuloSistema.Valor, BancoFixture.Usuario())
        Dim Campo As LayOutCamposNotaFiscalSaidaBO = BP.Novo()
        Campo.CdPessoaUsuaria = 1
        Campo.QtCaracter = 40

        Dim Erro As ErroValidacaoException = Assert.Throws(Of ErroValidacaoException)(Sub() BP.Incluir(Campo))

        Assert.Equal({"NmCampo"}, Erro.ListaExceptionVO.Select(Function(E) E.NmAtributo))
    End Sub

    ''' <summary>
    ''' A fiscal printer's day summary loaded and edited (MapaResumoECFBP.Salvar in Alterar mode) is
    ''' saved: its checksum is read back by the reductions counter of its key.
    ''' </summary>
    <Fact>
    Public Sub AlterarMapaResumoECFGravaAMudanca()
        Banco.Executar("INSERT INTO MapaResumoECF (Cd_PessoaUsuaria, Dt_Movimento, No_Impressora, Qt_ContReducoes, Qt_ContOperacoes, Vl_T01) VALUES (1, '2024-05-10', 19, 1901, 1950, 10)")
        Dim BP As New MapaResumoECFBP(Enumerador.ModuloSistema.Caixa_ECF, BancoFixture.Usuario())

        Try
            Dim Mapa As MapaResumoECFBO = BP.Obter(1, #5/10/2024#, 19, 1901)
            Mapa.VlT01 = 20
            Mapa.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar
            BP.Salvar(Mapa)

            Assert.Equal(20D, BP.Obter(1, #5/10/2024#, 19, 1901).VlT01)
        Finally
            Banco.Executar("DELETE FROM MapaResumoECF WHERE No_Impressora = 19")
        End Try
    End Sub

    ''' <summary>
    ''' One item of a fiscal memory receipt (MFDItensPorCupomBP.Excluir) is deleted by its order and
    ''' receipt counter; the receipt's other item stays.
    ''' </summary>
    <Fact>
    Public Sub ExcluirItemDoCupomDaMFDApagaSoOItem()
        Banco.Executar("INSERT INTO MFDItensPorCupom (Ordem, contCOOCupom, CodigoItem, Quantidade, ValorTotal) VALUES (1, 1950, 5, 1, 10), (2, 1950, 6, 1, 20)")
        Dim BP As New MFDItensPorCupomBP(Enumerador.ModuloSistema.Pdv, BancoFixture.Usuario())

        Try
            BP.Excluir(BP.Obter(1, 1950))

            Assert.Equal({2}, BP.Consultar(contCOOCupom:=1950).Select(Function(Item) Item.Ordem))
        Finally
            Banco.Executar("DELETE FROM MFDItensPorCupom WHERE contCOOCupom = 1950")
        End Try
    End Sub

    ''' <summary>
    ''' A product nature edited (NaturezaProdutoBP.Alterar) keeps the CFOPs of the ten later
    ''' operations, such as other outgoing operations within the state.
    ''' </summary>
    <Fact>
    Public Sub AlterarNaturezaGravaOsCfopsDasOutrasOperacoes()
        Banco.Executar("INSERT INTO NaturezaProduto (Cd_Natureza, Nm_Natureza) VALUES (1950, 'REVENDA')")
        Dim BP As New NaturezaProdutoBP(Enumerador.ModuloSistema.APP, BancoFixture.Usuario())

        Try
            Dim Natureza As NaturezaProdutoBO = BP.Obter(1950)
            Natureza.CdCFOPOutrasSaidasNaoEspecificadasEstadual = "5949"
            BP.Alterar(Natureza)

            Assert.Equal("5949", BP.Obter(1950).CdCFOPOutrasSaidasNaoEspecificadasEstadual)
        Finally
            Banco.Executar("DELETE FROM NaturezaProduto WHERE Cd_Natureza = 1950")
        End Try
    End Sub

    ''' <summary>
    ''' A sale of two products, each with a gift promotion (NotaSaidaBP.IncluirBrindeConcedido), gets
    ''' one granted gift per promotion, each with a number of its own.
    ''' </summary>
    <Fact>
    Public Sub BrindesDeDuasPromocoesNaMesmaNotaTemNumerosProprios()
        Banco.Executar("INSERT INTO NotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, Dt_Emissao, No_StatusNFe) VALUES (1, 104, 1950, '2024-05-10', 1)")
        Banco.Executar("INSERT INTO ItemNotaSaida (Cd_PessoaUsuaria, Cd_TipoNF, No_Nota, No_Item, Cd_Produto, Qt_Unidade, Vl_UnitVenda) VALUES (1, 104, 1950, 1, 10, 10, 5), (1, 104, 1950, 2, 20, 10, 6)")
        Banco.Executar("INSERT INTO Brinde (Cd_PessoaUsuaria, Cd_Brinde, Nm_Brinde) VALUES (1, 1950, 'BONE'), (1, 1951, 'CANECA')")
        Banco.Executar("INSERT INTO Promocao (Cd_PessoaUsuaria, Cd_Promocao, Cd_Produto, Cd_Brinde, No_TipoPromocao, Qt_Produto, Qt_Minima, Qt_Brinde, Ic_PagarMultiplosBrindes) " &
                       "VALUES (1, 1950, 10, 1950, 1, 1, 1, 1, 0), (1, 1951, 20, 1951, 1, 1, 1, 1, 0)")
        Dim BP As New NotaSaidaBP(Enumerador.ModuloSistema.NF2, BancoFixture.Usuario())

        Try
            BP.IncluirBrindeConcedido(1, 104, 1950)

            Dim Brindes As List(Of BrindeConcedidoBO) = New BrindeConcedidoBP(Enumerador.ModuloSistema.ValorBase, BancoFixture.Usuario()).Consultar(CdPessoaUsuaria:=1, NoNota:=1950)
            Assert.Equal({1950, 1951}, Brindes.Select(Function(B) B.CdPromocao).OrderBy(Function(C) C))
            Assert.Equal(2, Brindes.Select(Function(B) B.CdBrindeConcedido).Distinct().Count())
        Finally
            Banco.Executar("DELETE FROM BrindeConcedido WHERE No_Nota = 1950")
            Banco.Executar("DELETE FROM Promocao WHERE Cd_Promocao IN (1950, 1951)")
            Banco.Executar("DELETE FROM Brinde WHERE Cd_Brinde IN (1950, 1951)")
            Banco.Executar("DELETE FROM ItemNotaSaida WHERE No_Nota = 1950")
            Banco.Executar("DELETE FROM NotaSaida WHERE No_Nota = 1950")
        End Try
    End Sub

    ''' <summary>
    ''' The card reconciliation settings of a company without a reconciler (code 0, kept as NULL)
    ''' saved a second time replace the first ones.
    ''' </summary>
    <Fact>
    Public Sub ParametroConciliadoraCartaoSemConciliadoraSalvoDuasVezes()
        Dim BP As New ParametroConciliadoraCartaoBP(Enumerador.ModuloSistema.Financeiro, BancoFixture.Usuario())

        Try
            For Each DsChaveAPI As String In {"CHAVE1985A", "CHAVE1985B"}
                Dim Parametro As ParametroConciliadoraCartaoBO = BP.Novo()
                Parametro.CdPessoaUsuaria = 1985
                Parametro.DsChaveAPI = DsChaveAPI
                BP.Salvar(Parametro)
            Next

            Assert.Equal({"CHAVE1985B"}, BP.Consultar(1985).Select(Function(P) P.DsChaveAPI))
        Finally
            Banco.Executar("DELETE FROM ParametroConciliadoraCartao WHERE Cd_PessoaUsuaria = 1985")
        End Try
    End Sub

    ''' <summary>
    ''' The tax number of a person saved without one (PessoaBP.ObterCnpjOuCPF, asked for the seller of a
    ''' card sale) is empty.
    ''' </summary>
    <Fact>
    Public Sub CnpjOuCpfDePessoaSemDocumentoEVazio()
        Banco.Executar("INSERT INTO Pessoa (Cd_Pessoa, Nm_Pessoa, No_TipoPessoa) VALUES (1980, 'FRENTISTA SEM CPF', 1)")

        Try
            Assert.Equal("", New PessoaBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario()).ObterCnpjOuCPF(1980))
        Finally
            Banco.Executar("DELETE FROM Pessoa WHERE Cd_Pessoa = 1980")
        End Try
    End Sub

    ''' <summary>
    ''' An ECF product mapping included without its ECF product code (ProdutoImportacaoVendaECFBP.Incluir)
    ''' is refused with the validation error that lists the code as required.
    ''' </summary>
    <Fact>
    Public Sub IncluirMapeamentoECFSemCodigoRecusaComErroDeValidacao()
        Dim BP As New ProdutoImportacaoVendaECFBP(Enumerador.ModuloSistema.WEB, BancoFixture.Usuario())
        Dim Mapeamento As ProdutoImportacaoVendaECFBO = BP.Novo()
        Mapeamento.CdPessoaUsuaria = 1 : Mapeamento.CdTipoImportacaoVendaECF = 1 : Mapeamento.CdProduto = 10

        Dim Erro As ErroValidacaoException = Assert.Throws(Of ErroValidacaoException)(Sub() BP.Incluir(Mapeamento))

        Assert.Equal({"CdProdutoVendaECF"}, Erro.ListaExceptionVO.Select(Function(E) E.NmAtributo))
    End Sub

    ''' <summary>
    ''' A nozzle outage loaded, then changed by someone else and saved in edit mode
    ''' (PerdaComunicacaoBicoBP.Alterar), is refused as out of date and keeps the other change.
    ''' </summary>
    <Fact>
    Public Sub AlterarPerdaDeComunicacaoDesatualizadaRecusa()
        Banco.Executar("INSERT INTO PerdaComunicacaoBico (Cd_Bico, Cd_PerdaComunicacaoBico, Cd_PessoaUsuaria, No_AndamentoRegistro) VALUES (19, 1990, 1, 1)")
        Dim BP As New PerdaComunicacaoBicoBP(Enumerador.ModuloSistema.AutoPosto, BancoFixture.Usuario())

        Try
            Dim Perda As PerdaComunicacaoBicoBO = BP.Obter(19, 1990, 1)
            Banco.Executar("UPDATE PerdaComunicacaoBico SET No_AndamentoRegistro = 2 WHERE Cd_PerdaComunicacaoBico = 1990")
            Perda.NoAndamentoImpressao = 3
            Perda.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar

            Assert.Throws(Of ErroValidacaoException)(Sub() BP.Alterar(Perda))

            Assert.Equal(2, BP.Obter(19, 1990, 1).NoAndamentoRegistro)
        Finally
            Banco.Executar("DELETE FROM PerdaComunicacaoBico WHERE Cd_PerdaComunicacaoBico = 1990")
        End Try
    End Sub

    ''' <summary>
    ''' A client who may buy every item except those forbidden to him (restriction mode 1), with one
    ''' item forbidden, may buy another item (ProdutoBP.VereficarSeEPermitidoVendaDoItem), not the
    ''' forbidden one.
    ''' </summary>
    <Fact>
    Public Sub ClienteComUmItemProibidoCompraOsOutros()
        Banco.Executar("INSERT INTO Cliente (Cd_PessoaUsuaria, Cd_Cliente, No_RestricaoDeVenda) VALUES (1, 1930, 1)")
        Banco.Executar("INSERT INTO RestricaoDeVenda (Cd_PessoaUsuaria, Cd_Cliente, Cd_Produto, No_PermitirVenda) VALUES (1, 1930, 20, 0)")
        Dim BP As New ProdutoBP(Enumerador.ModuloSistema.Comercio, BancoFixture.Usuario())

        Try
            Assert.Equal("", BP.VereficarSeEPermitidoVendaDoItem(1, 1930, "", "", 0, 10, 20D, Nothing))
            Assert.NotEqual("", BP.VereficarSeEPermitidoVendaDoItem(1, 1930, "", "", 0, 20, 1D, Nothing))
        Finally
            Banco.Executar("DELETE FROM RestricaoDeVenda WHERE Cd_Cliente = 1930")
            Banco.Executar("DELETE FROM Cliente WHERE Cd_Cliente = 1930")
        End Try
    End Sub

    ''' <summary>
    ''' The purchase suggestion of one company (ProdutoBP.ConsultarGestaoEstoque) recomputes the average
    ''' sales only of its own products: another company's product keeps its own.
    ''' </summary>
    <Fact>
    Public Sub GestaoDeEstoqueAfetaSoAEmpresa()
        Banco.Executar("INSERT INTO Produto (Cd_PessoaUsuaria, Cd_Produto, Nm_Produto, Qt_Venda) VALUES (1931, 1931, 'ARLA 32', 4.5)")
        Dim BP As New ProdutoBP(Enumerador.ModuloSistema.Comercio, BancoFixture.Usuario())

        Try
            BP.ConsultarGestaoEstoque(1930, 0, 0, #5/1/2024#, #5/31/2024#, 15, 1)

            Assert.Equal(4.5D, BP.Obter(1931, 1931).QtVenda)
        Finally
            Banco.Executar("DELETE FROM Produto WHERE Cd_PessoaUsuaria = 1931")
        End Try
    End Sub

    ''' <summary>
    ''' An ECF product mapping whose register item code has letters (ProdutoImportacaoVendaECFBP.Obter)
    ''' is found, with the product it maps to.
    ''' </summary>
    <Fact>
    Public Sub ObterMapeamentoECFComCodigoAlfanumerico()
        Banco.Executar("INSERT INTO MFDItensCadastrados (Codigo, Descricao, IDCodigoItem, UnidMedida) VALUES ('A1932', 'OLEO 1L', 1932, 'UN')")
        Banco.Executar("INSERT INTO TipoImportacaoVendaECF (Cd_TipoImportacaoVendaECF, Nm_ImportacaoVendaECF) VALUES (1932, 'MFD')")
        Banco.Executar("INSERT INTO ProdutoImportacaoVendaECF (Cd_PessoaUsuaria, Cd_Produto, Cd_ProdutoVendaECF, Cd_TipoImportacaoVendaECF, Tx_Conversao) VALUES (1, 10, 'A1932', 1932, 1)")
        Dim BP As New ProdutoImportacaoVendaECFBP(Enumerador.ModuloSistema.WEB, BancoFixture.Usuario())

        Try
            Dim Mapeamento As ProdutoImportacaoVendaECFBO = BP.Obter(1, "A1932", 1932)

            Assert.NotNull(Mapeamento)
            Assert.Equal(10, Mapeamento.CdProduto)
        Finally
            Banco.Executar("DELETE FROM ProdutoImportacaoVendaECF WHERE Cd_TipoImportacaoVendaECF = 1932")
            Banco.Executar("DELETE FROM TipoImportacaoVendaECF WHERE Cd_TipoImportacaoVendaECF = 1932")
            Banco.Executar("DELETE FROM MFDItensCadastrados WHERE Codigo = 'A1932'")
        End Try
    End Sub

    ''' <summary>
    ''' A dipstick reading of 0 cm (TanqueBP.ObterMedidaRegua) gives the volume the tank's table holds
    ''' at 0 cm.
    ''' </summary>
    <Fact>
    Public Sub MedidaReguaDeZeroCentimetros()
        Banco.Executar("INSERT INTO Tanque (Cd_PessoaUsuaria, No_Tanque, Tp_MedidaTanque) VALUES (6401, 1, 6401)")
        Banco.Executar("INSERT INTO MedidaTanque (Tp_MedidaTanque, Qt_Centimetros, Qt_Litros) VALUES (6401, 0, 12), (6401, 10, 150)")
        Dim BP As New TanqueBP(Enumerador.ModuloSistema.VALOR_POSTO, BancoFixture.Usuario())

        Try
            Assert.Equal(12D, BP.ObterMedidaRegua(6401, 1, 0D))
        Finally
            Banco.Executar("DELETE FROM MedidaTanque WHERE Tp_MedidaTanque = 6401")
            Banco.Executar("DELETE FROM Tanque WHERE Cd_PessoaUsuaria = 6401")
        End Try
    End Sub

    ''' <summary>
    ''' A new TecBan transaction saved alone (TecBanBP.Salvar) and a card type's customer link saved in
    ''' a list (TipoCartaoClienteBP.Salvar) are stored.
    ''' </summary>
    <Fact>
    Public Sub SalvarTecBanETipoCartaoClienteGrava()
        Dim TecBan As New TecBanBP(Enumerador.ModuloSistema.APIBriviLio, BancoFixture.Usuario())
        Dim Cartoes As New TipoCartaoClienteBP(Enumerador.ModuloSistema.BackOffice, BancoFixture.Usuario())

        Try
            Dim Transacao As TecBanBO = TecBan.Novo()
            Transacao.CdPessoaUsuaria = 6402
            Transacao.DsTipoOperacao = "VEN"
            Transacao.NoIdentificacao = 6402
            Transacao.NoAutorizacao = 77
            TecBan.Salvar(Transacao)
            Dim Link As TipoCartaoClienteBO = Cartoes.Novo()
            Link.CdTipoCartao = 6403
            Link.CdCliente = 1
            Link.CdPessoaUsuaria = 1
            Link.NoEstabelecimento = 6403
            Cartoes.Salvar(New List(Of TipoCartaoClienteBO) From {Link})

            Assert.Equal(77, TecBan.Obter(6402, "VEN", 6402).NoAutorizacao)
            Assert.Equal(6403, Cartoes.Obter(6403).NoEstabelecimento)
        Finally
            Banco.Executar("DELETE FROM TecBan WHERE Cd_PessoaUsuaria = 6402")
            Banco.Executar("DELETE FROM TipoCartaoCliente WHERE Cd_TipoCartao = 6403")
        End Try
    End Sub

    ''' <summary>
    ''' An invoice type included with no series (TipoNFBP.Incluir) is stored (its series NULL).
    ''' </summary>
    <Fact>
    Public Sub IncluirTipoNFSemSerie()
        Dim BP As New TipoNFBP(Enumerador.ModuloSistema.ValorGestor, BancoFixture.Usuario())
        Dim TipoNF As TipoNFBO = BP.Novo()
        TipoNF.CdPessoaUsuaria = 6500
        TipoNF.CdTipoNF = 65
        TipoNF.DsTipoNF = "NF 6500"

        BP.Incluir(TipoNF)

        Assert.Equal("NF 6500", BP.Obter(6500, 65).DsTipoNF)
    End Sub

    ''' <summary>
    ''' The ECF count of cash payment types (TipoRecebimentoBP.VerificarQtTipoDeRecebimento) counts
    ''' only the company's own, not another company's.
    ''' </summary>
    <Fact>
    Public Sub QtRecebimentoDinheiroEcfSoDaEmpresa()
        Banco.Executar("INSERT INTO TipoRecebimento (Cd_PessoaUsuaria, Cd_TipoRecebimento, Nm_TipoRecebimento, Fl_DisCobranca) VALUES (6500, 5, 'DINHEIRO', 1), (6501, 5, 'DINHEIRO', 1)")
        Dim BP As New TipoRecebimentoBP(Enumerador.ModuloSistema.ValorPosSitef, BancoFixture.Usuario())

        Assert.Equal(1, BP.VerificarQtTipoDeRecebimento(6500, 0, Enumerador.OrigemRecebimento.Ecf).QtRecebimentoDinheiro)
    End Sub

    ''' <summary>
    ''' A payment type's integration saved with no edit mode (TipoRecebimentoIntegracaoBP.Salvar) updates
    ''' the stored row of its payment type, also when that row has no operator (NULL).
    ''' </summary>
    <Fact>
    Public Sub SalvarIntegracaoDeRecebimentoSemOperadora()
        Banco.Executar("INSERT INTO TipoRecebimentoIntegracao (Cd_PessoaUsuaria, Cd_Operadora, Cd_TipoRecebimento, Cd_TipoRecebimentoIntegracao) VALUES (6500, NULL, 65, 6500)")
        Dim BP As New TipoRecebimentoIntegracaoBP(Enumerador.ModuloSistema.ValorCtrc, BancoFixture.Usuario())
        Dim Integracao As TipoRecebimentoIntegracaoBO = BP.Novo()
        Integracao.CdTipoRecebimento = 65
        Integracao.CdOperadora = 7
        Integracao.CdTipoRecebimentoIntegracao = 6500

        BP.Salvar(Integracao)

        Assert.Equal(7, Assert.Single(BP.Consultar(65)).CdOperadora)
    End Sub

End Class
