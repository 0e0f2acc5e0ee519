' Writes the opening records of block 0 of a PIS/COFINS SPED text file, along with the
' branch-connection and closing-date checks that go with them. Each _geraRegistro method builds
' one pipe-delimited line, appends it to the shared StringBuilder, and adds one to QtLinhasBloco0
' and to its own record counter. ObterConexoesFiliais fills ListConexaoEmpresasBO, and
' _geraRegistro0111 must not run until that list is filled, because it walks the list and switches
' BDados to each branch through _controlarConexaoFiliais. _geraRegistro0140 writes one 0140 line
' per establishment and, after each one, calls the 0150, 0190, 0200, 0400 and 0450 generators.
' When a required user input is missing, CanceladoExportacao is set; data errors are rethrown with
' the record name added to the message.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum.Conversor


Partial Public Class SpedCofinsBP

#Region "Propriedades"


#Region "Quantidade de Registros para A/C"

#End Region

#End Region

#Region "Métodos"

#Region "Controlando Conexão com Filiais"

    ''' <summary>
    ''' Identifies this machine by the C drive serial and the computer name, then asks ConexaoBP for
    ''' the connections that match them and the first eleven characters of DsCNPJMatriz. A
    ''' DsCNPJMatriz shorter than eleven characters makes Substring throw. The function returns
    ''' False and sets CanceladoExportacao when the query gives Nothing or when the list is
    ''' ambiguous. On success it keeps the list for the branch loops.
    ''' </summary>
    Public Function ObterConexoesFiliais(ByVal DsCNPJMatriz As String) As Boolean

        Dim DsHd As String = Computador.ObterNumeroDoSerieHd("C")
        Dim DsPC As String = My.Computer.Name

        Dim ConexaoBP As ConexaoBP = New ConexaoBP(usuarioVO)
        Dim ListConexaoBO = ConexaoBP.ConsultarConexao(0, 0, 1, 0, DsPC, DsHd, "", DsCNPJMatriz.Substring(0, 11))

        If ListConexaoBO Is Nothing Then
            MsgBox("Erro na conexão com banco de dados. ", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Erro de conexão")
            CanceladoExportacao = True
            Return False
        ElseIf ListConexaoBO.Select(Function(conexao) conexao.CdCnpjOucCpf).Distinct.Count < ListConexaoBO.Count Then
            MsgBox("Existe duplicidade de conexão para este dispositivo. " & vbCrLf & "Entre em contato com o suporte e informe o numero " & DsHd & ". ", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "Erro de conexão")
            CanceladoExportacao = True
            Return False
        Else
            ' Sorting by CdCnpjOucCpf fixes the order in which _geraRegistro0111 visits the
            ' branches.
            ListConexaoEmpresasBO = ListConexaoBO.OrderBy(Function(conexao) conexao.CdCnpjOucCpf).ToList
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns True only when DtFinal is on or before the last fiscal closing date of
    ''' Contexto.CdPessoaUsuaria. A period that ends exactly on that date counts as closed, while
    ''' one ending a day later does not.
    ''' </summary>
    Public Function FoiConcluidoFechamentoDiario(ByVal DtFinal As Date) As Boolean

        Dim DtUltimoFechamentoFiscal As Date

        With _fechamentoDiarioBP()
            DtUltimoFechamentoFiscal = .ObterDataDoUltimoFechamentoFiscal(Contexto.CdPessoaUsuaria)
        End With

        If DtFinal > DtUltimoFechamentoFiscal Then
            Return False

        Else
            Return True
        End If

    End Function

#End Region

#Region "Controlando Conexão Com Filiais"

    ''' <summary>
    ''' Replaces BDados with a new BancoDeDados for the current system module. It uses DsConexao
    ''' when ConexaoBO is Nothing and the branch's own DsConexao otherwise. FabricaDeDados is reset
    ''' before each new BancoDeDados is built, and callers must open the new connection themselves.
    ''' </summary>
    Private Sub _controlarConexaoFiliais(ByVal ConexaoBO As ConexaoBO, ByVal DsConexao As String)

        If ConexaoBO Is Nothing Then

            FabricaDeDados.LimpararStringDeConexao()
            _BDados = New BancoDeDados(CType(Contexto.NoModuloSistema, ModuloSistema), DsConexao)

        Else

            'Conectando na filial
            FabricaDeDados.LimpararStringDeConexao()
            _BDados = New BancoDeDados(CType(Contexto.NoModuloSistema, ModuloSistema), ConexaoBO.DsConexao)

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Stores the received flag in CanceladoExportacao and returns it, so the caller can set the
    ''' flag and test it in one expression.
    ''' </summary>
    Public Function CancelarExportacao(ByVal CancelamentoRecebido As Boolean) As Boolean

        CanceladoExportacao = CancelamentoRecebido

        Return CanceladoExportacao

    End Function

    ''' <summary>
    ''' Normalizes DtReferencia through ConverterParaData and reads the last managerial closing
    ''' date. It then asks the user company object to prepare consolidated stock for DtReferencia.
    ''' </summary>
    Public Sub _PreparaEstoqueConsolidado(ByVal DtReferencia As Date)

        Dim DtBase As Date = ConverterStringParaData.ConverterParaData(DtReferencia)
        Dim DtUltimoFechamentoGerencial As DateTime

        With _fechamentoDiarioBP()
            DtUltimoFechamentoGerencial = ._obterDataDoUltimoFechamentoGerencial(Contexto.CdPessoaUsuaria)
        End With

        If DtBase > DtUltimoFechamentoGerencial Then
            Call Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        Else
            Call Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        End If

    End Sub

#End Region

#Region "Registro 0000: Abertura do Arquivo Digital e Identificação da Pessoa Jurídica"

    ''' <summary>
    ''' Writes record 0000. The fields, in order, are: layout version, rectification flag, an empty
    ''' field, the receipt number (filled only for rectification), the start and end dates as
    ''' ddMMyyyy with no separators, company name, company CNPJ digits, issuer UF, seven-character
    ''' city code, an empty field, and the constants 00 and 2.
    ''' </summary>
    Private Sub _geraRegistro0000(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, _
                                  ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal IcRetificacao As Boolean, ByVal PessoaEmitenteBO As PessoaBO)

        Try
            Dim DsRegistro As String = String.Empty
            DsRegistro += "|0000|"

            ' Picks the layout by the range that DtFinal falls into, with later periods getting
            ' higher versions. Each boundary is exclusive, so a DtFinal equal to a cut-off takes
            ' the next version. NoLeiaute keeps the same number as the text written to the line.
            If DtFinal < CDate("01/07/2012") Then
                DsRegistro += "002|"
                NoLeiaute = 2

            ElseIf DtFinal < CDate("01/06/2018") Then
                DsRegistro += "003|"
                NoLeiaute = 3

            ElseIf DtFinal < CDate("01/01/2019") Then
                DsRegistro += "004|"
                NoLeiaute = 4

            ElseIf DtFinal < CDate("01/01/2020") Then
                DsRegistro += "005|"
                NoLeiaute = 5

            Else
                DsRegistro += "006|"
                NoLeiaute = 6

            End If

            If IcRetificacao = True Then

                DsRegistro += "1|"

            Else

                DsRegistro += "0|"

            End If

            ' Adds the empty field that sits between the rectification flag and the receipt
            ' number.
            DsRegistro += "|"

            If IcRetificacao = True Then

                ' For a rectification, the user must type the receipt number. Marks are stripped
                ' from it and it must be numeric. Otherwise the routine sets the cancel flag and
                ' leaves before appending, so no 0000 line is written and the counters stay
                ' unchanged.
                Dim NoRecibo As String = ValidarCampo.RetirarMarcadores(InputBox("Arquivo sendo gerado como RETIFICAÇÃO." & vbCrLf & vbCrLf & "É obrigatório informar o número do recibo do arquivo a ser retificado:   ", "Numero recibo"))

                If (NoRecibo) <> String.Empty AndAlso IsNumeric(NoRecibo) = True Then

                    DsRegistro += NoRecibo.ToString + "|"

                Else

                    MsgBox("Número do recibo é obrigatório quando o arquivo é RETIFICAÇÃO!", vbExclamation, "Numero recibo")
                    CanceladoExportacao = True
                    Exit Sub

                End If

            Else

                DsRegistro += "|"

            End If

            DsRegistro += Format(DtInicio, "ddMMyyyy") + "|"

            DsRegistro += Format(DtFinal, "ddMMyyyy") + "|"

            DsRegistro += Trim(Contexto.EmpresaUsuariaBO.NmPessoa) + "|"

            DsRegistro += ValidarCampo.RetirarMarcadores(Contexto.EmpresaUsuariaBO.CdCgcCpf).Trim + "|"

            DsRegistro += PessoaEmitenteBO.DsSiglaUF + "|"

            ' Keeps the first seven characters of the IBGE city code. A code shorter than seven
            ' characters makes Substring throw, and the Catch below rethrows that as a record 0000
            ' error.
            DsRegistro += PessoaEmitenteBO._obterCidade(False).CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0") + "|"

            DsRegistro += "|"

            DsRegistro += "00|"

            DsRegistro += "2|"

            ' QtLinhasBloco0 is shared by every generator here, and each one adds exactly one per
            ' appended line.
            QtLinhasBloco0 += 1
            QtRegistro0000 += 1

            ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

        Catch ex As Exception

            Throw New Exception("Houve um erro quando estava sendo gerado o registro 0000: (Abertura do Arquivo Digital e Identificação da Pessoa Jurídica) " + ex.Message)

        End Try

    End Sub

#End Region

#Region "REGISTRO 0001: ABERTURA DO BLOCO 0"

    ''' <summary>
    ''' Writes the block 0 opening line with the fixed indicator 0, counting it like every other
    ''' block 0 line.
    ''' </summary>
    Private Sub _geraRegistro0001(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder)

        Try
            Dim DsRegistro As String = String.Empty

            DsRegistro += "|0001|"

            DsRegistro += "0|"

            ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

            QtLinhasBloco0 += 1
            QtRegistro0001 += 1

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0001; " + ex.Message)

        End Try

    End Sub

#End Region

#Region "Registro 0100: Dados do Contabilista"

    ''' <summary>
    ''' Writes record 0100 for the accountant. The CRC comes from the user company rather than from
    ''' the accountant's record, and the routine throws when the CRC is empty. The firm's CNPJ is
    ''' written only when the accounting firm is a different person from the accountant. The e-mail
    ''' falls back from the accountant to the firm and throws when both are empty.
    ''' </summary>
    Private Sub _geraRegistro0100(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal PessoaContadorBO As PessoaBO, _
                                  ByVal PessoaContabilidadeBO As PessoaBO, ByVal DtFinal As Date)

        Try
            Dim DsRegistro As String = String.Empty

            DsRegistro += "|0100|"

            DsRegistro += PessoaContadorBO.NmPessoa.Trim + "|"

            DsRegistro += ValidarCampo.RetirarMarcadores(PessoaContadorBO.CdCgcCpf) + "|"

            If Contexto.EmpresaUsuariaBO.CdCrc <> String.Empty Then
                DsRegistro += Contexto.EmpresaUsuariaBO.CdCrc.ToString + "|"

            Else
                Throw New Exception("É obrigatório informar o CRC do contador no arquivo SPED, esta informação não consta no banco de dados. ")

            End If

            ' When the accountant and the firm share a CdPessoa, the CNPJ field is left empty
            ' instead of repeating the accountant's number.
            If PessoaContabilidadeBO.CdPessoa <> PessoaContadorBO.CdPessoa Then
                DsRegistro += ValidarCampo.RetirarMarcadores(PessoaContabilidadeBO.CdCgcCpf) + "|"

            Else
                DsRegistro += "|"

            End If

            DsRegistro += ValidarCampo.RetirarMarcadores(PessoaContadorBO.CdEp) + "|"

            DsRegistro += Trim(PessoaContadorBO.NmTipoLogradouro) + " " + Trim(PessoaContadorBO.NmLogradouro) + "|"

            DsRegistro += PessoaContadorBO.NoImovel.ToString.Trim + "|"

            DsRegistro += PessoaContadorBO.DsComplemento + "|"

            DsRegistro += PessoaContadorBO.NmBairro.ToString.Trim + "|"

            ' The phone keeps 10 digits for periods before the cut-off and 11 after it. Short
            ' numbers are zero-padded on the left and long ones keep their leading digits. For
            ' example, 12345678 becomes 0012345678 or 00012345678, and 123456789012 becomes
            ' 12345678901 under the 11-digit rule.
            If DtFinal < CDate("01/01/2012") Then
                DsRegistro += ValidarCampo.RetirarMarcadores(PessoaContadorBO.CdTelefone).ToString.PadLeft(10, "0").Substring(0, 10) + "|"

            Else
                DsRegistro += ValidarCampo.RetirarMarcadores(PessoaContadorBO.CdTelefone).ToString.PadLeft(11, "0").Substring(0, 11) + "|"

            End If

            DsRegistro += "|"

            If PessoaContadorBO.DsEmailFornecedor <> String.Empty Then
                DsRegistro += PessoaContadorBO.DsEmailFornecedor + "|"

            ElseIf PessoaContabilidadeBO.DsEmailFornecedor <> String.Empty Then
                DsRegistro += PessoaContabilidadeBO.DsEmailFornecedor + "|"

            Else
                Throw New Exception("É obrigatório informar o e-mail do contador no arquivo do SPED, esta informação não consta no cadastro. ")

            End If

            DsRegistro += PessoaContadorBO._obterCidade(False).CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0") + "|"

            QtLinhasBloco0 += 1
            QtRegistro0100 += 1

            ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

        Catch ex As Exception

            Throw New Exception("Houve um erro quando estava sendo gerado o registro 0100 (Dados do contador); " + ex.Message)

        End Try

    End Sub

#End Region

#Region "REGISTRO 0110: Regimes de Apuração da Contribuição Social e de Apropriação de Crédito"

    ''' <summary>
    ''' Writes record 0110 from the user company's tax option and credit appropriation method,
    ''' followed by the constant 1. From layout 3 onward a fourth field follows: it holds 2 when the
    ''' company's SPED type equals SpedPisCofinsConsolidado and is empty otherwise. Under layout 2
    ''' that field is left out entirely.
    ''' </summary>
    Private Sub _geraRegistro0110(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal SpedPisCofinsConsolidado As Integer, ByVal NoLeiaute As Integer)

        Try
            Dim DsRegistro As String = String.Empty

            DsRegistro += "|0110|"

            DsRegistro += CStr(Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal) + "|"

            DsRegistro += CStr(Contexto.EmpresaUsuariaBO.NoMetodoApropriacaoCreditoPisCofins) + "|"

            DsRegistro += "1|"

            If NoLeiaute >= 3 Then
                If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsConsolidado Then
                    DsRegistro += "2|"

                Else
                    DsRegistro += "|"

                End If

            End If

            QtLinhasBloco0 += 1
            QtRegistro0110 += 1

            ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 0110 (Regimes de Apuração da Contribuição Social e de Apropriação de Crédito) " + ex.Message)

        End Try

    End Sub

#End Region

#Region "REGISTRO 0111: RECEITA BRUTA MENSAL PARA FINS DE RATEIO DE CRÉDITO COMUNS"

    ''' <summary>
    ''' Writes record 0111 with the gross revenue summed over every branch. Each branch is queried
    ''' on its own connection with its own CdPessoaUsuaria for the period. The total goes in the
    ''' first and last value fields, and the three middle fields are written as zero.
    ''' </summary>
    Private Sub _geraRegistro0111(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal DtInicial As Date, ByVal DtFinal As Date)

        Dim DsRegistro As String
        Dim DtReader As System.Data.Common.DbDataReader
        Dim SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim VlReceitaVenda As Decimal

        ' ObterConexoesFiliais must have succeeded before this point. If ListConexaoEmpresasBO is
        ' still Nothing, For Each throws before anything is written.
        For Each ConexaoBO As ConexaoBO In ListConexaoEmpresasBO

            _controlarConexaoFiliais(ConexaoBO, String.Empty)

            BDados.AbrirConexao()

            DtReader = SpedCofinsDal._registroSped0111(BDados, ConexaoBO.CdPessoaUsuaria, DtInicial, DtFinal)

            While DtReader.Read
                ' CDec throws on a DBNull VlVenda, so the query must return a value on every row.
                ' For example, rows of 1000.50 and 250 across two branches add up to 1250.50.
                VlReceitaVenda += CDec(DtReader("VlVenda"))
            End While

            DtReader.Close()

        Next

        ' Switches back to the matrix connection so that the generators running after this one
        ' read the matrix database rather than the last branch visited.
        _controlarConexaoFiliais(Nothing, DsConexaoMatriz)

        BDados.AbrirConexao()

        Try
            DsRegistro = String.Empty

            DsRegistro += "|0111|"
            ' The format gives two decimals, no digit grouping and at least one integer digit. For
            ' example, 0.5 is written as 0, the culture's decimal separator, then 50.
            DsRegistro += Format(VlReceitaVenda, "########0.00") + "|"

            DsRegistro += Format(0, "########0.00") + "|"

            DsRegistro += Format(0, "########0.00") + "|"

            DsRegistro += Format(0, "########0.00") + "|"

            DsRegistro += Format(VlReceitaVenda, "########0.00") + "|"

            QtLinhasBloco0 += 1
            QtRegistro0111 += 1

            ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 0111: (Receita Bruta Mensal Para Fins de Rateio de Créditos Comuns) " + ex.Message)

        Finally
            If DtReader IsNot Nothing Then
                DtReader.Close()

            End If

        End Try

    End Sub

#End Region

#Region "REGISTRO 0140: CADASTRO DE ESTABELECIMENTOS"

    ''' <summary>
    ''' Writes one 0140 line per establishment row. After each line it emits that establishment's
    ''' 0150, 0190, 0200, 0400 and 0450 records, so those records follow their 0140 line in the
    ''' file.
    ''' </summary>
    Private Sub _geraRegistro0140(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal IcAtualizarCstENatureza As Boolean, _
                                  ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, _
                                  ByVal NotipoSped As Integer, ByVal NoModoControleVendaCartao As Integer, _
                                  ByVal NoOpcaoTributacaoReceitaFederal As BriviLio.Valor.Comum.Enumerador.NoOpcaoTributacaoReceitaFederal, ByVal NaoCumulativoLucroReal As Integer, _
                                  ByVal IcExportaNotaConsumoPisCofins As Boolean, ByVal IcExportarNotaDeEntradaSemCredito As Boolean)

        Dim SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim DtReader As System.Data.Common.DbDataReader = Nothing
        Dim DsRegistro As String
        Dim ListRegistro0140 As List(Of Registro0140CofinsVO) = New List(Of Registro0140CofinsVO)
        Dim Registro0140CofinsVO As Registro0140CofinsVO
        Dim DadosVO As Registro0140CofinsVO

        Try
            ' Rows are first copied into Registro0140CofinsVO objects, with DBNull replaced by
            ' empty strings. This lets the reader be closed before the nested generators open
            ' their own readers on BDados.
            DtReader = SpedCofinsDal._registroSped0140(BDados, CdPessoaUsuaria)

            While DtReader.Read
                Registro0140CofinsVO = New Registro0140CofinsVO

                With Registro0140CofinsVO
                    If DtReader.Item("NmPessoa") IsNot DBNull.Value Then
                        .NmPessoa = DtReader("NmPessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If

                    If DtReader.Item("CdCgcCpf") IsNot DBNull.Value Then
                        .CdCgcCpf = DtReader("CdCgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If DtReader.Item("DsSiglaUF") IsNot DBNull.Value Then
                        .DsSiglaUF = DtReader("DsSiglaUF")
                    Else
                        .DsSiglaUF = String.Empty
                    End If

                    If DtReader.Item("CdIEstRg") IsNot DBNull.Value Then
                        .CdIEstRg = DtReader("CdIEstRg")
                    Else
                        .CdIEstRg = String.Empty
                    End If

                    If DtReader.Item("CdCidadeIBGE") IsNot DBNull.Value Then
                        .CdCidadeIBGE = DtReader("CdCidadeIBGE")
                    Else
                        .CdCidadeIBGE = String.Empty
                    End If

                End With

                ListRegistro0140.Add(Registro0140CofinsVO)

            End While

            If DtReader IsNot Nothing Then DtReader.Close()

            For Each DadosVO In ListRegistro0140

                DsRegistro = String.Empty
                DsRegistro += "|0140|"

                DsRegistro += CStr(CdPessoaUsuaria) + "|"

                DsRegistro += Trim(DadosVO.NmPessoa) + "|"

                DsRegistro += ValidarCampo.RetirarMarcadores(DadosVO.CdCgcCpf).ToString.Trim + "|"

                DsRegistro += Trim(DadosVO.DsSiglaUF) + "|"

                DsRegistro += Trim(ValidarCampo.RetirarMarcadores(DadosVO.CdIEstRg)) + "|"

                ' An empty or short CdCidadeIBGE, including one that was DBNull in the row, makes
                ' Substring throw. That error is rethrown as a 0140 error.
                DsRegistro += DadosVO.CdCidadeIBGE.ToString.Substring(0, 7).PadLeft(7, "0") + "|"

                DsRegistro += "|"

                DsRegistro += "|"

                QtLinhasBloco0 += 1
                QtRegistro0140 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

                'GERA REGISTRO 0150
                _geraRegistro0150(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal, NotipoSped, NoModoControleVendaCartao)

                'GERA REGISTRO 0190
                _geraRegistro0190(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal, NotipoSped)

                'GERA REGISTRO 0200
                _geraRegistro0200(ConteudoArquivoStringBuilder, CdPessoaUsuaria, NotipoSped, DtInicio, DtFinal)

                'GERA REGISTRO 0400
                _geraRegistro0400(ConteudoArquivoStringBuilder)

                'GERA REGISTRO 0450
                _geraRegistro0450(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicio, DtFinal, NotipoSped, NoOpcaoTributacaoReceitaFederal, NaoCumulativoLucroReal, IcExportaNotaConsumoPisCofins, IcExportarNotaDeEntradaSemCredito)

            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0140 (Cadastro de Estabelecimentos); " + ex.Message)

        Finally
            If DtReader IsNot Nothing Then DtReader.Close()

        End Try

    End Sub

#End Region

#Region "REGISTRO: 0150 CADASTRO DE PARTICIPANTE"

    ''' <summary>
    ''' Writes one record 0150 per participant returned for the period, SPED type and card-sale
    ''' control mode. Text fields are cut with Mid and then trimmed: address, complement and
    ''' district to 60 characters, number to 10. For example, a 75-character address keeps its first
    ''' 60 characters.
    ''' </summary>
    Private Sub _geraRegistro0150(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByRef NoTipoSped As Integer, ByVal NoModoControleVendaCartao As Integer)

        Dim DsRegistro As String
        Dim DtReader As System.Data.Common.DbDataReader
        Dim SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Dim NmPessoa As String = String.Empty

        Try
            DtReader = SpedCofinsDal._registroSped0150(BDados, CdPessoaUsuaria, DtInicio, DtFinal, NoTipoSped, NoModoControleVendaCartao)

            While DtReader.Read()

                ' NmPessoa is set before the other fields are read, so an error message names the
                ' participant that was being written. If the failure happens before the first row,
                ' the name is empty.
                NmPessoa = Trim(DtReader("NmPessoa"))

                DsRegistro = String.Empty
                DsRegistro += "|0150|"

                DsRegistro += CStr(DtReader("CdPessoa")) + "|"

                DsRegistro += NmPessoa + "|"

                DsRegistro += CStr(DtReader("CdPais")) + "|"

                DsRegistro += ValidarCampo.RetirarMarcadores(DtReader("CdCnpj")) + "|"

                DsRegistro += ValidarCampo.RetirarMarcadores(DtReader("CdCpf")) + "|"

                DsRegistro += ValidarCampo.RetirarMarcadores(Trim(DtReader("CdIEst"))) + "|"

                ' The IBGE code is zero-padded on the left to seven characters, so 123 becomes
                ' 0000123. Longer codes are not cut here.
                DsRegistro += CStr(DtReader("CdCidadeIBGE")).PadLeft(7, "0") + "|"

                DsRegistro &= DtReader("CdSuframa") & "|"

                DsRegistro += Trim(Mid(DtReader("DsEndereco"), 1, 60)) + "|"

                DsRegistro += Trim(Mid(DtReader("NoImovel"), 1, 10)) + "|"

                DsRegistro += Trim(Mid(DtReader("DsComplemento"), 1, 60)) + "|"

                DsRegistro += Trim(Mid(Trim(DtReader("NmBairro")), 1, 60)) + "|"

                QtLinhasBloco0 += 1
                QtRegistro0150 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

            End While

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0150 (Cadastro de Participante): " + NmPessoa + ex.Message)

        Finally
            If DtReader IsNot Nothing Then
                DtReader.Close()

            End If

        End Try

    End Sub

#End Region

#Region "Registro - 0190: UNIDADE DE MEDIDA"

    ''' <summary>
    ''' Writes one record 0190 per unit of measure returned for the establishment, period and SPED
    ''' type, each with its code and trimmed description. The reader is closed in Finally even when
    ''' formatting fails.
    ''' </summary>
    Private Sub _geraRegistro0190(ByRef ConteudoArquivoStringBuilder As System.Text.StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date, ByVal NotipoSped As Integer)

        Dim DsRegistro As String
        Dim DtReader As System.Data.Common.DbDataReader = Nothing
        Dim SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try

            DtReader = SpedCofinsDal._registroSped0190(BDados, CdPessoaUsuaria, DtInicio, DtFinal, NotipoSped)

            While DtReader.Read()

                DsRegistro = "|"
                DsRegistro += "0190|"
                DsRegistro &= DtReader("CdUnidade") & "|"
                DsRegistro += Trim(DtReader("DsUnidadeMedida")) + "|"

                QtLinhasBloco0 += 1
                QtRegistro0190 += 1

                ConteudoArquivoStringBuilder.AppendLine(DsRegistro)

            End While

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0190 (Unidades de Medida); " + ex.Message)

        Finally
            If DtReader IsNot Nothing Then DtReader.Close()

        End Try

    End Sub

#End Region

End Class
