#Region "IMPORTACOES"

Imports System.Text

#End Region
''' <summary>
''' Builds the whole Sintegra file in memory, one 126-character line per record, and writes it
''' only after every record group is done. The record counters are instance fields, so one
''' instance should run one export at a time.
''' </summary>
Public Class SintegraBP

#Region "DECLARACOES"

    ''' <summary>
    ''' Variável que armazena o Nome do Campo com Erro
    ''' </summary>
    Public NmCampoErroCrítica As String

    Private PeAndamento As Byte
    Private DeAndamento As String
    Private TiAndamento As String
    ''' <summary>
    ''' These counters only grow as lines are appended and are read by record 90.
    ''' ZerarQtRegistros clears them at the start of each export.
    ''' </summary>
    Private QtRegistros50 As Integer
    Private QtRegistros53 As Integer
    Private QtRegistros54 As Integer
    Private QtRegistros60M As Integer
    Private QtRegistros60A As Integer
    Private QtRegistros60D As Integer
    Private QtRegistros60I As Integer
    Private QtRegistros60R As Integer
    Private QtRegistros61 As Integer
    Private QtRegistros61R As Integer
    Private QtRegistros88 As Integer
    Private QtRegistros74 As Integer
    Private QtRegistros75 As Integer
    Private QtRegistros70 As Integer
    Private QtRegistros71 As Integer
    ''' <summary>
    ''' Increased by records 60R and 75 and cleared with the counters; it is not part of the
    ''' record 90 totals.
    ''' </summary>
    Private reg As Integer
    ''' <summary>
    ''' Set through CancelaExportacao and polled before each record group in ExportaSintegra.
    ''' </summary>
    Private Cancelamento As Boolean
    Private idConexaoCarregada As Integer

    Public Delegate Sub AndamentoSintegraEventHandler(ByVal DsAndamento As String)
    ''' <summary>
    ''' Raised by ExportaSintegra once per record group, with the group number and a fixed total
    ''' of 14.
    ''' </summary>
    Public Delegate Sub AndamentoRegistroEventHandler(QtRegistroFeito As Integer, QtRegistroTotal As Integer, DsDescricao As String)
    Public Delegate Sub AndamentoDetalheRegistroEventHandler(DsDescricao As String)
#End Region

#Region "EVENTOS"
    Public Event AndamentoRegistro As AndamentoRegistroEventHandler
    Public Event AndamentoDetalheRegistro As AndamentoDetalheRegistroEventHandler
#End Region

#Region "METODOS"
    ''' <summary>
    ''' Each helper builds a new business object on this instance's connection and user; nothing
    ''' is kept between calls.
    ''' </summary>
    Private Function _estoqueBP() As EstoqueBP
        Return New EstoqueBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _kardexBP() As KardexBP
        Return New KardexBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _notaEntradaBP() As NotaEntradaBP
        Return New NotaEntradaBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _PessoaBP() As PessoaBP
        Return New PessoaBP(Me.BDados, Me.usuarioVO)
    End Function
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(Me.BDados, Me.usuarioVO)
    End Function
    ''' <summary>
    ''' Allows only the five literal method names, including the spelling "Impremir". Any other
    ''' name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                Return True
            Case "Incluir"
                Return True
            Case "Alterar"
                Return True
            Case "Excluir"
                Return True
            Case "Impremir"
                Return True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo: {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

    ''' <summary>
    ''' Generates records 10, 11, 50, 53, 54, 60, 61, 70, 71, 74 (only with an inventory date),
    ''' 75 and 90 in that order, then writes the text to ArquivoStream. The order matters
    ''' because record 90 counts every line appended before it. Errors from any step propagate
    ''' and nothing is written to the stream. Returns True when it runs to the end.
    ''' </summary>
    Public Function ExportaSintegra(ByRef CdPessoaUsuaria As Integer,
                                    ByVal DtInventarioEstoque As Date?,
                                    ByVal DtInicial As Date,
                                    ByVal DtFinal As Date,
                                    ByVal IcRetificacao As Boolean,
                                    ByVal ArquivoStream As IO.Stream)

        ' Holds the whole file until the end, so a failure in any record group leaves the
        ' stream untouched.
        Dim ConteudoArquivoStringBuilder As StringBuilder = New StringBuilder
        Dim TipoTotEcfIcmsAtual As Integer = Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao
        ' Both flags are declared without a value and never assigned here, so the 53 and 75
        ' steps always receive False.
        Dim IcSomenteCombustivel As Boolean
        Dim IcConsiderarDataEntregaNoFiltro As Boolean
        ' Stays 0 and is passed to the 60A step, where only aliquot totalizers whose type
        ' equals 0 are written.
        Dim TipoTotEcfIcms As Integer = 0
        Dim QtAndamentoTotal As Integer = 0
        Dim QtAndamentoAtual As Integer = 1

        ' The counters live on the instance, so they must be cleared before generating.
        ' Otherwise a second export on the same object would carry the previous totals into
        ' record 90.
        Me.ZerarQtRegistros()

        'Convertendo as datas para zerar as horas
        DtInicial = Format(DtInicial, "dd/MM/yyyy")

        ' Assigning the formatted text back to a Date drops the time part. The conversion
        ' reparses the text with the current culture, which must read dd/MM/yyyy. The day
        ' loops start from DtInicial and step with AddDays(1), so any time left on it would
        ' reach every day's query.
        DtFinal = Format(DtFinal, "dd/MM/yyyy")

        Try
            ' One connection is opened for the whole export and shared by every DAL call
            ' below. The Finally closes it whether the steps succeed, fail or are cancelled.
            Me.BDados.AbrirConexao()

            Dim PessoaEmitenteBO As PessoaBO = _
                Contexto.EmpresaUsuariaBO._obterPessoa(Contexto.CdPessoaUsuaria <> Nothing)
            ' Failing here aborts before any record is built. The connection is still closed
            ' by the Finally.
            If PessoaEmitenteBO Is Nothing Then _
                Throw New Exception("Não foi possivel obter a Pessoa EmpresaUsuaria através da EmpresaUsuaria na geração do registro")

            ' Passes run from 1 to 15 while the cases stop at 14, so the last pass only
            ' re-checks the cancel flag.
            QtAndamentoTotal = 15
            For QtAndamentoAtual = 1 To QtAndamentoTotal

                ' Senão, grava o último registro que foi gerado antes do cancelamento solicitado
                ' pelo cliente

                If Me.Cancelamento Then
                    ' Leaving the loop skips the remaining groups, but the lines built so far
                    ' are still written below. If the stop comes before group 14, the file has
                    ' no totals record.
                    Exit For
                End If

                ' Each case is one record group. The event reports the group number against a
                ' fixed total of 14.
                Select Case QtAndamentoAtual

                    Case 1
                        RaiseEvent AndamentoRegistro(1, 14, "Criando registro 10")
                        '	1 2	        n(02)     	    Identificação do Registro – Tipo 10
                        '	3 16	    n(14)	        CNPJ – normalmente corresponde à identificação do Posto Revendedor
                        '	17 30	    a ou n (14)	    Inscrição Estadual – Informação sem máscara de formatação
                        '	31 65	    a (35)	        Razão Social ou Nome do Emitente
                        '	66 95	    a (30)	        Município – nome do município do Posto Revendedor
                        '	96 97	    a(02)	        Sigla da Unidade da Federação

                        '	98 107	    n(10)	        Fax – número do fax, preferivelmente sem máscara de formatação
                        '	108 115	    n(08)	        Data de Início a que se refere o arquivo magnético
                        '	116 123	    n(08)	        Data de Fim a que se refere o arquivo magnético
                        '	124 124	    n(01)	        Código da Identificação da Estrutura: sempre informar 3
                        '	125 125	    n(01)	        Código da Identificação do Tipo da Atividade
                        '	            Caso possua mais de um tipo de operação, registrar a que tiver o maior valor contábil
                        ' 	126 126	    n(01)	        Código da Finalidade do Arquivo Magnético: 1 – Original ou 2 - Retificação
                        Call Me._registroSintegra10(ConteudoArquivoStringBuilder, PessoaEmitenteBO, IcRetificacao, DtFinal, DtInicial)

                    Case 2

                        RaiseEvent AndamentoRegistro(2, 14, "Criando registros 11")
                        '     1 2	        n(02)           Identificação do Registro – Tipo 11
                        '     3 36	    a (34)          Logradouro e Número
                        '    37 41	    a ou n(05)      Número
                        '    42 63	    a (22)          Complemento
                        '    64 78	    a (15)          Bairro
                        '    79 86	    n(08)           CEP
                        '    87 114	    a (28)          Nome do Contato
                        '   115 126	    n(12)           Telefone/Fax – o número informado nesse campo deve ser o do Fax

                        Call Me._registroSintegra11(ConteudoArquivoStringBuilder, PessoaEmitenteBO)

                    Case 3

                        RaiseEvent AndamentoRegistro(3, 14, "Criando registro 50")

                        Call Me._registroSintegra50(ConteudoArquivoStringBuilder, DtInicial, DtFinal)

                    Case 4

                        RaiseEvent AndamentoRegistro(4, 14, "Criando registro 53")

                        '	 Atenção!
                        '	 Para fins fiscais, esses valores devem ser informados no registro 74 do Sintegra.
                        ' 	Caso não haja estoque em trânsito na data limite, enviar um registro 53 zerado e informar
                        '	o RECEBIMENTO DE MERCADORIAS COM SUBSTITUIÇÃO TRIBUTÁRIA no Registro 75 da produção
                        '	física do último dia de entrega de mercadorias na GSPN/Matriz).

                        Call Me._registroSintegra53(ConteudoArquivoStringBuilder, PessoaEmitenteBO.DsSiglaUF, DtFinal, DtInicial, IcSomenteCombustivel, IcConsiderarDataEntregaNoFiltro)

                    Case 5

                        RaiseEvent AndamentoRegistro(5, 14, "Criando registro 54")

                        Call Me._registrosSintegra54(ConteudoArquivoStringBuilder, DtFinal, DtInicial)

                    Case 6

                        RaiseEvent AndamentoRegistro(6, 14, "Criando registro 60")

                        Call Me._registroSintegra60CF(ConteudoArquivoStringBuilder, DtFinal, DtInicial, TipoTotEcfIcms)

                    Case 7

                        RaiseEvent AndamentoRegistro(7, 14, "Criando registro 60R")

                        Call Me._registroSintegra60CFR(ConteudoArquivoStringBuilder, DtInicial, DtFinal)

                    Case 8

                        RaiseEvent AndamentoRegistro(8, 14, "Criando registro 61")

                        Call Me._registroSintegra61N(ConteudoArquivoStringBuilder, DtFinal, DtInicial)

                    Case 9

                        RaiseEvent AndamentoRegistro(9, 14, "Criando registro 61R")

                        Call Me._registroSintegra61R(ConteudoArquivoStringBuilder, DtFinal, DtInicial)

                    Case 10

                        RaiseEvent AndamentoRegistro(10, 14, "Criando registro 70")

                        Call Me._registroSintegra70(ConteudoArquivoStringBuilder, DtInicial, DtFinal)

                    Case 11

                        RaiseEvent AndamentoRegistro(11, 14, "Criando registro 71")

                        Call Me._registroSintegra71(ConteudoArquivoStringBuilder, DtInicial, DtFinal)

                    Case 12

                        ' Record 74 is produced only when an inventory date is given. Without
                        ' it, record 90 carries no 74 count.
                        If DtInventarioEstoque IsNot Nothing Then
                            RaiseEvent AndamentoRegistro(12, 14, "Criando registro 74")

                            Call Me._registroSintegra74(PessoaEmitenteBO.DsSiglaUF, DtInventarioEstoque, ConteudoArquivoStringBuilder)
                        End If

                    Case 13

                        RaiseEvent AndamentoRegistro(13, 14, "Criando registro 74")

                        ' Receives DtInventarioEstoque even when it is Nothing, unlike the 74
                        ' step.
                        Call Me._registroSintegra75(ConteudoArquivoStringBuilder, DtInicial, DtFinal, DtInventarioEstoque, IcSomenteCombustivel)

                    Case 14

                        RaiseEvent AndamentoRegistro(14, 14, "Criando registro 90")

                        ' Must stay the last group, since record 90 totals the counters filled
                        ' by every earlier group.
                        Call Me._registroSintegra90(ConteudoArquivoStringBuilder, PessoaEmitenteBO)

                End Select

            Next

            ' Clears the flag so that a cancel from this run does not stop the next export on
            ' the same instance.
            Me.CancelaExportacao(False)

            ' Grava o arquivo
            BriviLio.Valor.Comum.Texto.GravaArquivoTexto(ArquivoStream, ConteudoArquivoStringBuilder.ToString)

        Catch Ex As Exception

            Throw Ex

        Finally

            Me.BDados.FecharConexao()

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Stores the flag and returns it. A caller passes True to ask for a stop. ExportaSintegra
    ''' passes the current value to read it without changing it, and passes False once it is
    ''' done.
    ''' </summary>
    Public Function CancelaExportacao(ByVal CancelamentoRecebido As Boolean) As Boolean
        Me.Cancelamento = CancelamentoRecebido
        Return Me.Cancelamento
    End Function

    Public Sub _PreparaEstoqueConsolidado(ByVal DtReferencia As Date)

        Dim FormatedDtAtual As Date = Comum.Conversor.ConverterStringParaData.ConverterParaData(DtReferencia)

        Dim FormatedDtFecha As Date = _
            Me._fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(Contexto.CdPessoaUsuaria)

        If FormatedDtAtual > FormatedDtFecha Then
            Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        Else
            Contexto.EmpresaUsuariaBO._preparaEstoqueConsolidado(DtReferencia, True)
        End If

    End Sub

    '   Efetua a exportação do registro Tipo 10

    Private Sub _registroSintegra10(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                    ByVal PessoaEmitenteBO As PessoaBO,
                                    ByVal IcRetificacao As Boolean,
                                    ByVal DtFinal As Date, ByVal DtInicio As Date)
        ' Header record, one line of 126 characters (2+14+14+35+30+2+10+8+8+1+1+1). Every
        ' column after a field depends on that field keeping its width.
        Dim linha As String
        Dim FormatedCdCgcCpf As String
        Dim FormatedCdIEstRg As String
        Dim FormatedNmPessoa As String

        Try
            ' The CNPJ/CPF is appended without padding. The header lines up only when the
            ' stripped value has exactly 14 digits.
            linha = String.Empty

            '   Identificação do Registro – Tipo 10
            linha = linha + "10"

            ' Remove todos os possíveis marcadores do CNPj ou CPF
            FormatedCdCgcCpf = Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdCgcCpf)

            ' CNPj ou CPF
            linha = linha + FormatedCdCgcCpf

            ' Remove todos os possíveis marcadores do CdEstRg
            FormatedCdIEstRg = Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdIEstRg)

            ' Identificação da Pessoa 
            If FormatedCdIEstRg.Length < 14 Then
                ' Registrations shorter than 14 characters are right-filled with spaces;
                ' longer ones are cut to the first 14.
                linha = linha + FormatedCdIEstRg.PadRight(14, " ")
            Else
                linha = linha + FormatedCdIEstRg.Substring(0, 14)
            End If

            ' Razão Social ou nome do emitente 
            FormatedNmPessoa = PessoaEmitenteBO.NmPessoa
            ' The name is fitted to exactly 35 characters, padded with spaces or cut.
            If FormatedNmPessoa.Length < 35 Then
                linha = linha + FormatedNmPessoa.PadRight(35, " ")
            Else
                linha = linha + FormatedNmPessoa.Substring(0, 35)
            End If

            '   Município – nome do município do Posto Revendedor
            linha = linha + PessoaEmitenteBO.NmCidade.ToString.PadRight(30, " ")

            '   Sigla da Unidade da Federação
            linha = linha + PessoaEmitenteBO.DsSiglaUF.ToString.PadRight(2, " ")

            ' Telefone (Fax da Empresa) somente os numeros
            Dim Telefone As String = Comum.ValidarCampo.RetirarMarcadores(Left(PessoaEmitenteBO.CdTelefone, 15))

            ' The fax field is 10 digits. An empty value gives ten zeros, and up to 10 digits
            ' is left-filled with zeros. When a longer number has 9 as its third digit, that
            ' digit is dropped and the next 8 kept. For example, 11912345678 becomes 11 +
            ' 12345678 = 1112345678, so such numbers need at least 11 digits.
            If Telefone Is Nothing OrElse Telefone = "" Then
                ' Telefone não informado!
                linha += "0000000000"
            ElseIf Telefone.Length <= 10 Then
                ' Telefone sem DD
                linha += Telefone.PadLeft(10, "0")
            Else
                ' Telefone com dd maior que 10
                If Telefone.Substring(2, 1) = "9" Then
                    ' DD de 3 dígitos onde o primeiro digito é o nove
                    linha = linha + Telefone.Substring(0, 2) + Telefone.Substring(3, 8)
                Else
                    ' DD com 3 digitos onde o primeiro não é o nove
                    linha = linha + Telefone.Substring(0, 10)
                End If
            End If
            '   Data de Início a que se refere o arquivo magnético – AAAAMMDD
            linha = linha + Format(DtInicio, "yyyyMMdd")

            '   Data de Fim a que se refere o arquivo magnético – AAAAMMDD
            linha = linha + Format(DtFinal, "yyyyMMdd")

            '   Código da Identificação da Estrutura: sempre informar 3
            linha = linha + "3"

            '   Código da Identificação do Tipo da Atividade:    3 – Outro (Loja de cosméticos) 
            linha = linha + "3"

            '   Código da Finalidade do Arquivo Magnético: 1 – Original ou 2 – Retificação
            If IcRetificacao Then
                linha = linha + "2"
            Else
                linha = linha + "1"
            End If

            ' AppendLine adds Environment.NewLine after each record, so every record sits on
            ' its own line.
            ConteudoArquivoStringBuilder.AppendLine(linha)

        Catch Ex As Exception
            ' Only the inner error's message is kept, prefixed with the record number, so
            ' callers can see which group failed.
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 10: " & Ex.Message)
        Finally

        End Try

    End Sub

    '   Atualização do Registro Sintegra 11
    '   Resolvido os problemas quanto o DsComplemento Nulo
    '   Incluido a verificação NmFuncionario para somente obter AC
    '------------------------------------------------------------

    Private Sub _registroSintegra11(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal PessoaEmitenteBO As PessoaBO)

        ' Address record, 126 characters (2+34+5+22+15+8+28+12). The house number is
        ' left-filled with zeros, so 123 becomes 00123.
        Dim linha As String
        Dim FormatedDsComplemento As String
        Dim FormatedNmAuxiliarContabil As String
        Dim FormatedNmBairro As String
        Dim FormatedNmLogradouro As String
        Dim Telefone As String

        Try

            linha = String.Empty

            ' 1 2 Identificação do Registro – Tipo 11
            linha = linha + "11"

            'Identificação da Pessoa 
            FormatedNmLogradouro = PessoaEmitenteBO.NmLogradouro
            ' 3 36 Logradouro e Número
            If FormatedNmLogradouro.Length < 34 Then
                ' The street is fitted to exactly 34 characters, padded with spaces or cut.
                linha = linha + FormatedNmLogradouro.PadRight(34, " ")
            Else
                linha = linha + FormatedNmLogradouro.Substring(0, 34)
            End If

            '   37 41	a ou n(05)      Número
            linha = linha + (Format(PessoaEmitenteBO.NoImovel, "").PadLeft(5, "0"))

            ' Nothing gives 22 spaces. Values under 22 characters are trimmed, then padded;
            ' longer ones are cut to 22.
            FormatedDsComplemento = PessoaEmitenteBO.DsComplemento

            '   42 63	a (22)          Complemento

            If FormatedDsComplemento Is Nothing OrElse FormatedDsComplemento Is System.DBNull.Value Then
                linha = linha + String.Empty.PadRight(22, " ")
            Else
                If FormatedDsComplemento.Length < 22 Then
                    linha = linha + Trim(FormatedDsComplemento).PadRight(22, " ")
                Else
                    linha = linha + FormatedDsComplemento.Substring(0, 22)
                End If

            End If

            '   64 78	a (15)          Bairro
            FormatedNmBairro = Trim(PessoaEmitenteBO.NmBairro)

            ' The neighbourhood is trimmed first, then padded or cut to 15.
            If FormatedNmBairro.Length < 15 Then
                linha = linha + FormatedNmBairro.PadRight(15, " ")
            Else
                linha = linha + FormatedNmBairro.Substring(0, 15)
            End If

            '   79 86	n(08)           CEP
            linha = linha + Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdEp) _
                                                             .ToString.PadLeft(8, "0")
            ' The CEP above is left-filled with zeros to 8 after RetirarMarcadores. The
            ' contact name is the logged user's NmFuncionario. Nothing gives 28 spaces, and
            ' longer names are cut to 28.
            FormatedNmAuxiliarContabil = Contexto.UsuarioBO.NmFuncionario

            '   87 114	a (28)          Nome do Contato
            If FormatedNmAuxiliarContabil Is Nothing OrElse FormatedNmAuxiliarContabil.Length < 28 Then
                linha = linha + If(FormatedNmAuxiliarContabil, String.Empty).PadRight(28, " ")
            Else
                linha = linha + FormatedNmAuxiliarContabil.Substring(0, 28)
            End If

            ' The fax here is 12 digits. Empty gives 12 zeros, up to 12 digits is left-filled
            ' with zeros, and more than 12 keeps the first 12.
            Telefone = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(Left(PessoaEmitenteBO.CdTelefone, 15))

            '   115 126	n(12)           Telefone/Fax – o número informado nesse campo deve ser o do Fax

            If Telefone Is Nothing OrElse Telefone = "" Then
                linha = linha + "000000000000"
            Else
                If Telefone.Length <= 12 Then
                    linha = linha + Telefone.PadLeft(12, "0")
                Else
                    linha = linha + Telefone.Substring(0, 12)
                End If
            End If

            ConteudoArquivoStringBuilder.AppendLine(linha)

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro 11: " & Ex.Message)
        Finally

        End Try

    End Sub

    '----------
    ' Registro Sintegra 50
    '----------

    Private Sub _registroSintegra50(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal DtInicio As Date, ByVal DtFinal As Date)

        ' Walks the period one day at a time and writes each day's issued notes before its
        ' received ones. Within a day, issued lines therefore come first.
        Dim DataReferencia As Date = Format(DtInicio, "dd/MM/yyyy")

        Try

            Do While DataReferencia <= DtFinal

                If DataReferencia > DtFinal Then Exit Do

                Call Me._registroSintegra50NFEmitido(ConteudoArquivoStringBuilder, DataReferencia)

                Call Me._registroSintegra50NFRecebida(ConteudoArquivoStringBuilder, DataReferencia)

                DataReferencia = DataReferencia.AddDays(1)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros Sintegra 50: " & Ex.Message)
        Finally

        End Try

    End Sub

    '   Atualização do Registro NF Emitido do Sintegra50
    Private Sub _registroSintegra50NFEmitido(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                        ByVal DtReferencia As Date)

        ' Issued-note record, one line per note of the day. It is 126 characters when every
        ' field keeps its width (2+14+14+8+2+2+3+6+4+1+13+13+13+13+13+4+1).
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim FormatedCdCgcCpf As String
        Dim FormatedCdIEstRg As String
        Dim DsSerie As String
        Dim Sintegra50DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra50DAL._registroSintegra50NFEmitido(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            ' Rows come from the DAL for this company and day. The reader is closed in Finally
            ' even when a row fails.
            Do While NotasFiscaisDataReader.Read

                linha = String.Empty

                ' 1 2	a(02) Identificação do Registro – Tipo 50
                linha = linha + "50"

                ' Remove todos os possíveis marcadores do CNPJ ou CPF
                FormatedCdCgcCpf = Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                                                     .PadLeft(14, "0")

                '   3 16	n(14)
                '   CNPJ do destinatário – deve conter informações válidas. Preenchimento obrigatório
                '   para os documentos fiscais modelos 1, 1-A e 2 (Notas fiscais, Avulsa e de Venda
                '   a Consumidor, respectivamente).

                '   Retira todos os possíveis marcadores da Inscrição Estadual
                FormatedCdIEstRg = Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                '   customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                '   sair no SINTEGRA
                If FormatedCdIEstRg = String.Empty Then
                    ' An empty registration becomes ISENTO, so type 2 and 3 persons never get
                    ' a blank field.
                    FormatedCdIEstRg = "ISENTO"
                End If

                ' 	17 30	    a ou n(14)  
                '   Inscrição Estadual inválida ou não informada quando o Destinatário
                '   não for contribuinte do ICMS.
                '   Obs1: Se Contribuinte e não destacado o ICMS, informar dados válidos e gerar
                '   ocorrência com código de INFORMAÇÃO DE OPERAÇÕES SEM DESTAQUE DE
                '   ICMS, de importância 2 (FISCAL: sem repercussão na execução).
                '
                '   Obs2: Não confundir o conteúdo do campo Inscrição Estadual/RG com o tipo de
                '   Inscrição do Contribuinte. Caso o tipo inscrição seja 2 ou 3, informar o número da
                '   inscrição/RG ao invés do CGC ou CPF.

                Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                    ' Type 1 always writes ISENTO followed by 8 spaces (14 characters) and
                    ' ignores the stored registration.
                    Case 1
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + "ISENTO        "
                    ' Types 2 and 3 write the CNPJ/CPF left-filled with zeros to 14, so an
                    ' 11-digit CPF gets three leading zeros. The registration is padded to 14.
                    Case 2
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    Case 3
                        linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    ' Any other person type writes 14 zeros and 14 spaces.
                    Case Else
                        'Customizado para não dar erro, jogando
                        'como zeros o campo, que não é obrigatório.
                        linha = linha + Format("0", "").PadLeft(14, "0")
                        linha = linha + " ".PadRight(14, " ")
                End Select

                '   31 38	    n(08)       Data de Emissão do Documento – Informar no formato AAAAMMDD. Deve ser menor 
                '                           ou igual a 31 de dezembro do ano do registro 10 e menor ou
                '                           igual a 30 de abril do ano subsequente, se o registro 10 
                '                           (cabeçalho) informar tipo de Invent. e Períodos da Escrita Fiscal (reg. 60)
                '                           com código 2. 
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissao"), "yyyyMMdd")


                '   39 40	    a(02)       Unidade da Federação do Emitente do Documento Fiscal – informação que
                '                           estar contida nos dois primeiros caracteres do código do IBGE para identificação
                '                           dos municípios.

                If NotasFiscaisDataReader.Item("DsSiglaUF") IsNot DBNull.Value Then
                    ' A null state gives two spaces.
                    linha = linha + NotasFiscaisDataReader.Item("DsSiglaUF").ToString.PadRight(2, " ")

                Else
                    linha = linha + " ".PadRight(2, " ")
                End If

                '   41 42	n(02)       Modelo da Nota Fiscal (CODMOD) ver conteúdo no Item 10 do Anexo I
                linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")

                '   43 45 	s(03)       Série do Documento Fiscal - Caso o contribuinte não possua código de identificação
                '                       da série do documento, informar os três espaços, obedecendo ao leiaute
                '                       dos registros.

                DsSerie = NotasFiscaisDataReader.Item("DsSerie").ToString

                If DsSerie = String.Empty OrElse DsSerie Is System.DBNull.Value Then
                    ' ToString has already turned a null series into an empty string, which is
                    ' what sends nulls to this three-space branch.
                    linha = linha + "   "
                Else
                    linha = linha + DsSerie.PadRight(3, " ")
                End If

                '   46 51 	n(06)       Número do Documento Fiscal
                linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadLeft(6, "0")

                '   53 56	    n(04)       Código Fiscal de Operações e Prestações (CFOP)
                If NotasFiscaisDataReader.Item("CdCfop") Is DBNull.Value Then
                    ' A note without a CFOP aborts the whole export; the wrapped message names
                    ' this record.
                    Throw New Exception()
                Else
                    ' The money fields after the CFOP are the value times 100 in 13
                    ' zero-filled digits, so 1234.56 gives 0000000123456. Fractions of a cent
                    ' are rounded by Format. The rate is times 100 in 4 digits, so 17.5 gives
                    ' 1750.
                    linha = linha + NotasFiscaisDataReader.Item("CdCfop").ToString.PadLeft(4, "0")
                End If
                '   57 57	a(01)       Natureza da Operação – Se for emitente informar P
                linha = linha + "P"

                '   58 70	n(13)       Valor Total do Documento Fiscal (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlContabil") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posições

                '   71 83	n(13)       Base de Calculado ICMS (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlBaseCalculoIcms") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posições

                '   84 96	n(13)       Valor do ICMS (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIcms") * 100, "0000000000000")

                '   97 109	n(13)       Valor das Isentas ou Não Tributadas
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIsentasOuNaoTributada") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posições

                '   110 122	n(13)       Valor das Outras (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlOutras") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posições

                '   123 126	n(04)       Alíquota do Imposto (2 decimais EX. 1750 = 17,5%)
                linha = linha + Format(NotasFiscaisDataReader.Item("TxIcms") * 100, "0000")

                '   127 127	a(01)       Situação do Documento Fiscal
                If NotasFiscaisDataReader.Item("DsModeloNF") = "55" Then

                    ' Model 55 takes the situation from NoStatusNFe: 1 and 4 give N, 2 gives
                    ' S, 3 gives 2, 5 gives 4, and anything else gives N.
                    Select Case CInt(NotasFiscaisDataReader.Item("NoStatusNFe"))
                        Case 1, 4 'StatusNotaFiscal.Normal, StatusNotaFiscal.Denegada
                            linha = linha + "N"
                        Case 2 'StatusNotaFiscal.Cancelada
                            linha = linha + "S"
                        Case 3 'StatusNotaFiscal.Inutilizada
                            linha = linha + "2"
                        Case 5 'StatusNotaFiscal.NumeracaoSaltada
                            linha = linha + "4"
                        Case Else
                            linha = linha + "N"
                    End Select

                Else
                    '       Solicitação 3205
                    If NotasFiscaisDataReader.Item("IcCancelada") Then
                        ' Other models rely on IcCancelada alone: True gives S, otherwise N.
                        linha = linha + "S"
                    Else
                        linha = linha + "N"
                    End If
                End If

                ' Counted before the append so that record 90 matches the lines written.
                QtRegistros50 += 1
                '   Dar append da linha
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra50 NF Emitido: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '   Atualização do Registro NF Recebida do Sintegra50
    '   Solicitação 3297
    '   Corrigido o tamanho do campo NoNota
    '------------------------------------------------------------

    Private Sub _registroSintegra50NFRecebida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                              ByVal DtReferencia As Date)

        ' Received-note record, same layout as the issued one. It is dated by the entry date
        ' DtEntrega, has nature T and always has situation N.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim FormatedCdCgcCpf As String
        Dim FormatedCdFornecedorIEstRg As String
        Dim Sintegra50DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra50DAL._registroSintegra50NFRecebida(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            Do While NotasFiscaisDataReader.Read

                linha = String.Empty

                '   Identificação do Registro – Tipo 50

                linha = linha + "50"

                ' Retira todos os possíveis caracteres do CNPJ ou CPF
                FormatedCdCgcCpf = Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                                                    .PadLeft(14, "0")

                ' Remove todos os possíveis marcadores da InscrEstadual
                FormatedCdFornecedorIEstRg = Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                '   customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                '   sair no SINTEGRA
                If FormatedCdFornecedorIEstRg = String.Empty Then
                    ' An empty registration becomes ISENTO, as for issued notes.
                    FormatedCdFornecedorIEstRg = "ISENTO"
                End If

                '   3 16	        n(14)	    CNPJ do Emitente e da NF
                '   Inscrição Estadual inválida ou não informada quando o Fornecedor não for contribuinte do ICMS. 
                '   Obs1: Se o Fornecedor for contribuinte mas não tiver destacado o ICMS, informar dados válidos e gerar 
                '   ocorrência com código de INFORMAÇÃO DE OPERAÇÕES SEM DESTAQUE DE ICMS, de importância 2 (FISCAL: sem repercussão na execução). 
                '   Obs2: Não confundir o conteúdo deste Campo com o Tipo de Incrição do Fornecedor (Campo 7 do Registro 34), 
                '   caso este campo (Campo 7 do Reg34) seja 2 ou 3, informar o número da inscrição/RG contido neste campo (Campo 8 do Reg34) 

                Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                    Case 1
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + "ISENTO        "
                    Case 2
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")
                    Case 3
                        linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                        linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")
                    Case Else
                        'Customizado para não dar erro, jogando
                        'como zeros o campo, que não é obrigatório.
                        linha = linha + Format("0", "").PadLeft(14, "0")
                        linha = linha + " ".PadRight(14, " ")
                End Select


                '   32 39	n(08)	    Data de Emissão e Data Entrada do Documento Fiscal no Estabelecimento
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEntrega"), "yyyyMMdd")

                '   41 40	a(02)	    Unidade da Federação do Emitente do Documento Fiscal - Informação que deverá
                '   estar contida nos dois primeiros caracteres do código do IBGE para identificação dos municípios
                linha = linha + NotasFiscaisDataReader.Item("DsSiglaUF").ToString.PadRight(2, " ")

                '   41 42	    n(02)	    Modelo da Nota Fiscal (CODMOD)
                linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")

                '   43 45	    s(03)	    Série do Documento Fiscal - Caso o contribuinte não possua código de identificação
                '                           da série do documento, informar os três espaços, obedecendo ao leiaute
                '                           dos registros.

                If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value OrElse NotasFiscaisDataReader.Item("DsSerie") = String.Empty Then
                    linha = linha + "   "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(3, " ")
                End If

                '   46 51	    n(06)	    Número do Documento Fiscal
                '   Caso o Documento possua mais de 6 números, preencher com os 6 ultimos.           
                If Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) > 6 Then

                    ' Numbers over six digits keep the last six: 12345678 gives Mid(s, 3, 6) =
                    ' 345678. Shorter numbers are left-filled with zeros.
                    linha = linha + Mid(Format(NotasFiscaisDataReader.Item("NoNota"), ""), Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) - 5, 6)
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadLeft(6, "0")
                End If

                '   53 56	    n(04)	    Código Fiscal de Operações e Prestações (CFOP)
                linha = linha + NotasFiscaisDataReader.Item("CdCfop").ToString.PadLeft(4, "0")

                '   57 57	    a(01)	    Natureza da Operação – t se for Recebimento por Transferência
                linha = linha + "T"

                '   58 70	n(13)	    Valor Total do Documento Fiscal (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlTotal") * 100, "0000000000000")


                '   71 83	n(13)	    Base de Calculado ICMS (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlBaseCalculoIcms") * 100, "0000000000000")

                '   84 96	n(13)	    Valor do ICMS (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIcms") * 100, "0000000000000")


                '   97 109	n(13)	    Valor das Isentas ou Não Tributadas (2 decimais)
                linha = linha + Format((NotasFiscaisDataReader.Item("VlIsenta") * 100), "0000000000000")
                '   110 122	n(13)	    Valor das Outras (2 decimais)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlOutras") * 100, "0000000000000")

                '   123 126	n(04)	    Alíquota do Imposto (2 decimais EX. 1750 = 17,5%)
                linha = linha + Format(NotasFiscaisDataReader.Item("TxIcms") * 100, "0000")

                '   127 127	    a(01)	Situação do Documento Fiscal
                linha = linha + "N"

                ' Counted before the append so that record 90 matches the lines written.
                QtRegistros50 += 1

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra50NFRecebida: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '----------
    ' Registro Sintegra 53
    '   Atenção!
    '	 Para fins fiscais, esses valores devem ser informados no registro 74 do Sintegra.
    '   Caso não haja estoque em trânsito na data limite, enviar um registro 53 zerado e informar
    '	o RECEBIMENTO DE MERCADORIAS COM SUBSTITUIÇÃO TRIBUTÁRIA no Registro 75 da produção
    '	física do último dia de entrega de mercadorias na GSPN/Matriz.
    '----------

    Private Sub _registroSintegra53(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal SgUfEmpresaUsuaria As String, _
                                    ByVal DtFinal As Date, _
                                    ByVal DtInicio As Date, _
                                    ByVal IcSomenteCombustivel As Boolean, _
                                    ByVal IcConsiderarDataEntregaNoFiltro As Boolean)
        ' Works day by day like record 50. Each day's rows are written with that day as their
        ' date.
        Dim DataReferencia As Date = Format(DtInicio, "dd/MM/yyyy")

        Try

            Do While DataReferencia <= DtFinal
                If DataReferencia > DtFinal Then
                    Exit Do
                End If

                ' Efetuando a inclusão das informações do Registro Tipo 53 NFs recebidas

                Call Me._registroSintegra53Recebida(ConteudoArquivoStringBuilder, SgUfEmpresaUsuaria, DataReferencia, IcSomenteCombustivel, IcConsiderarDataEntregaNoFiltro)

                DataReferencia = DataReferencia.AddDays(1)
            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros Sintegra 53: " & Ex.Message)
        Finally

        End Try

    End Sub

    Private Sub _registroSintegra53Recebida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                            ByVal SgUfEmpresaUsuaria As String, _
                                            ByVal DtReferencia As Date, _
                                            ByVal IcSomenteCombustivel As Boolean, _
                                            ByVal IcConsiderarDataEntregaNoFiltro As Boolean)
        ' The date written in each line is this day, not a column from the row.
        Dim DataReferencia As Date = DtReferencia
        Dim Sintegra53DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim linha As String

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal

            NotasFiscaisDataReader = Sintegra53DAL._registroSintegra53NFRecebida(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia, IcSomenteCombustivel, IcConsiderarDataEntregaNoFiltro)

            Dim FormatedCdCgcCpf As String
            Dim FormatedCdFornecedorIEstRg As String

            Do While NotasFiscaisDataReader.Read

                ' se nao tiver nada nao vamos somar aqui, para evitar de considerar antes do periodo anterior
                If NotasFiscaisDataReader("VlBasCalIcmsST") <> 0 And NotasFiscaisDataReader("VlIcmsST") <> 0 Then

                    ' Only rows where both the ST base and the ST value differ from zero
                    ' produce a line. Other rows are skipped without a line or a count.
                    linha = String.Empty

                    '   Identificação do Registro – Tipo 53

                    linha = linha + "53"

                    '   3 16	n(14)	CNPJ do Emitente e da NF
                    FormatedCdCgcCpf = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                                                                           .PadLeft(14, "0")

                    FormatedCdFornecedorIEstRg = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                    'customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                    'sair no SINTEGRA
                    If FormatedCdFornecedorIEstRg = String.Empty Then
                        ' An empty registration becomes ISENTO.
                        FormatedCdFornecedorIEstRg = "ISENTO"
                    End If

                    ' 17       14 ou 15   Inscrição Estadual inválida ou não informada quando o Fornecedor não for contribuinte
                    '            do ICMS. 
                    ' OBS       Não confundir o conteúdo deste Campo com o Tipo de Incrição do Fornecedor (Campo 7 do Registro 34),
                    '          caso este campo (Campo 7 do Reg34) seja 2 ou 3, informar o número da inscrição/RG
                    '          contido no campo 8 do Reg34

                    Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                        ' Type 1 writes ISENTO plus 8 spaces, types 2 and 3 the registration
                        ' padded to 14, and any other type 14 zeros and 14 spaces.
                        Case 1
                            linha = linha + FormatedCdCgcCpf
                            linha = linha + "ISENTO        "
                        Case 2
                            linha = linha + FormatedCdCgcCpf
                            linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")
                        Case 3
                            linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                            linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")

                        Case Else
                            ' Customizado para não dar erro, jogando
                            'como zeros o campo, que não é obrigatório.
                            linha = linha + Format("0", "").PadLeft(14, "0")
                            linha = linha + " ".PadRight(14, " ")
                    End Select

                    '  32        8               Data de Emissão e Data Entrada do Documento Fiscal no Estabelecimento
                    linha = linha + Format(DataReferencia, "yyyyMMdd")

                    '  41        2               Unidade da Federação do Emitente do Documento Fiscal:
                    '                            Informe a sigla da Unidade da Federação. 
                    '       Verificar se é null
                    If Not NotasFiscaisDataReader.Item("DsSiglaUF") Is Convert.DBNull Then
                        linha = linha + NotasFiscaisDataReader.Item("DsSiglaUF").ToString.PadRight(2, " ")
                    Else
                        ' A null state falls back to the SgUfEmpresaUsuaria column of the same
                        ' row.
                        linha = linha + NotasFiscaisDataReader.Item("SgUfEmpresaUsuaria").ToString.PadRight(2, " ")
                    End If

                    '  43        2               Modelo da Nota Fiscal (CODIGO MODELO)
                    linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")

                    ' 45         3               Série do Documento Fiscal - Caso o contribuinte não possua código de
                    '                            identificação da série do documento, informar os três espaços, obedecendo
                    '                            ao leiaute dos registros.
                    If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value OrElse NotasFiscaisDataReader.Item("DsSerie") = String.Empty Then
                        linha = linha + "   "
                    Else
                        linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(3, " ")
                    End If

                    '  51        6               Número do Documento
                    '   Caso o Documento possua mais de 6 números, preencher com os 6 ultimos.           
                    If Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) > 6 Then

                        ' Numbers over six digits keep the last six; shorter ones are
                        ' left-filled with zeros.
                        linha = linha + Mid(Format(NotasFiscaisDataReader.Item("NoNota"), ""), Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) - 5, 6)
                    Else
                        linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadLeft(6, "0")
                    End If

                    ' 55         4               Código Fiscal de Operações e Prestações (CFOP)
                    If NotasFiscaisDataReader.Item("CdCfop") Is DBNull.Value Then
                        ' A row without a CFOP aborts the whole export.
                        Throw New Exception()
                    Else
                        linha = linha + NotasFiscaisDataReader.Item("CdCfop").ToString.PadLeft(4, "0")
                    End If

                    ' 57         1               Natureza da Operação – “T” se for Recebimento por Transferência
                    linha = linha + "T"

                    ' 58 	    13 
                    ' Bloco da Solicitação 3575
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlBasCalIcmsST") * 100, "0000000000000")
                    ' The three 13-digit values are the ST base, the ST ICMS and the other
                    ' expenses, each times 100.
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlIcmsST") * 100, "0000000000000")
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlOutrasDespesas") * 100, "0000000000000")

                    ' The situation is always N here.
                    linha = linha + "N"

                    '   123       1               Natureza da Operação do Imposto Retido por Substituição:
                    '                            1- ICMS entregue; 2- ICMS repassado; 3- ICMS Retido
                    linha = linha + " "

                    '   124       29              Branco. Poderá ser utilizado pelas empresas que possuam, 
                    '                             na linha do registro tipo 53, mais até 29 posições 
                    '                             para campos de uso interno do contribuinte. 
                    linha = linha + " ".PadRight(29, " ")
                    ' 
                    '   Dar append da linha
                    QtRegistros53 += 1
                    ' With the 29 trailing blanks the line is 126 characters:
                    ' 2+14+14+8+2+2+3+6+4+1+13+13+13+1+1+29.
                    ConteudoArquivoStringBuilder.AppendLine(linha)
                End If
            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra 53 Recebida: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '   Atualização do Registro NF Emitida do Sintegra53
    '       Corrigido o calculo do ImpostoST do 53 emitida

    Private Sub _registroSintegra53NFEmitida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                             ByVal DtReferencia As Date, _
                                             ByVal SgUfEmpresaUsuaria As String)

        ' Record 53 for issued notes, built from the previous ST sums. Only rows with a
        ' positive previous ST base produce a line. A null state falls back to the
        ' SgUfEmpresaUsuaria argument.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim FormatedCdCgcCpf As String
        Dim FormatedCdFornecedorIEstRg As String
        Dim Sintegra53DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try


            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra53DAL._registroSintegra53NFEmitida(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            Do While NotasFiscaisDataReader.Read

                'Passando a mandar o ICMS ST anterior nas notas emitidas

                If NotasFiscaisDataReader.Item("SomaDeVlBaseCalculoIcmsStAnterior") > 0 Then

                    linha = String.Empty

                    '   1     2                       Identificação do Registro – Tipo 53

                    linha = linha + "53"

                    '   3     14                      CNPJ do Destinatário

                    FormatedCdCgcCpf = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                                                                            .PadLeft(14, "0")

                    FormatedCdFornecedorIEstRg = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                    'customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                    'sair no SINTEGRA
                    If FormatedCdFornecedorIEstRg = String.Empty Then
                        FormatedCdFornecedorIEstRg = "ISENTO"
                    End If

                    ' 17        14 ou 15                Inscrição Estadual inválida ou não informada quando o Fornecedor não for contribuinte
                    '                                   do ICMS.
                    ' OBS       Não confundir o conteúdo deste Campo com o Tipo de Incrição do Fornecedor (Campo 7 do Registro 34),
                    '                                   caso este campo (Campo 7 do Reg34) seja 2 ou 3, informar o número da 
                    '                                   inscrição/RG contido no Campo 8 do Reg34


                    Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                        Case 1
                            linha = linha + FormatedCdCgcCpf
                            linha = linha + "ISENTO        "
                        Case 2
                            linha = linha + FormatedCdCgcCpf
                            linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")
                        Case 3
                            linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                            linha = linha + FormatedCdFornecedorIEstRg.PadRight(14, " ")
                        Case Else
                            'Customizado para não dar erro, jogando
                            'como zeros o campo, que não é obrigatório.
                            linha = linha + Format("0", "").PadLeft(14, "0")
                            linha = linha + " ".PadRight(14, " ")
                    End Select

                    '  32        8               Data de Emissão e Data Entrada do Documento Fiscal no Estabelecimento
                    linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissao"), "yyyyMMdd")


                    '  41        2               Unidade da Federação do Emitente do Documento Fiscal:
                    '                            Informe a sigla da Unidade da Federação. 
                    '       Verificar se é null

                    If Not NotasFiscaisDataReader.Item("DsSiglaUF") Is Convert.DBNull Then

                        linha = linha & NotasFiscaisDataReader.Item("DsSiglaUF").PadRight(2, " ")

                    Else

                        linha = linha + SgUfEmpresaUsuaria.PadRight(2, " ")

                    End If

                    '  43        2               Modelo da Nota Fiscal (CODIGO MODELO)
                    linha = linha & NotasFiscaisDataReader.Item("DsModeloNF").PadRight(2, "0")

                    ' 45         3               Série do Documento Fiscal - Caso o contribuinte não possua código de
                    '                            identificação da série do documento, informar os três espaços, obedecendo
                    '                            ao leiaute dos registros.

                    If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value OrElse NotasFiscaisDataReader.Item("DsSerie") = String.Empty Then
                        linha = linha + "   "
                    Else
                        linha = linha & NotasFiscaisDataReader.Item("DsSerie").PadRight(3, " ")
                    End If

                    '  51        6               Número do Documento
                    linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadRight(6, "0")

                    ' 55         4               Código Fiscal de Operações e Prestações (CFOP)

                    If NotasFiscaisDataReader.Item("CdCfop") Is DBNull.Value Then
                        Throw New Exception()
                    Else
                        linha = linha + NotasFiscaisDataReader.Item("CdCfop").ToString.PadRight(4, "0")
                    End If

                    ' 57         1               Natureza da Operação
                    linha = linha + "P"

                    ' 58 	    13 
                    ' Bloco da Solicitação 3575
                    linha = linha + Format(NotasFiscaisDataReader.Item("SomaDeVlBaseCalculoIcmsStAnterior") * 100, "0000000000000")
                    linha = linha + Format(NotasFiscaisDataReader.Item("SomaDeVlIcmsStAnterior") * 100, "0000000000000")
                    ' The other-expenses value is always zero for issued notes.
                    linha = linha + Format(0, "0000000000000")

                    ' A null cancel flag counts as not cancelled.
                    If NotasFiscaisDataReader.Item("IcCancelada") Is DBNull.Value Then
                        linha = linha + "N"
                    Else
                        If NotasFiscaisDataReader.Item("IcCancelada") Then
                            linha = linha + "S"
                        Else
                            linha = linha + "N"
                        End If
                    End If

                    '   123       1               Natureza da Operação do Imposto Retido por Substituição:
                    '                            1- ICMS entregue; 2- ICMS repassado; 3- ICMS Retido
                    linha = linha + " "

                    '   124       2               Branco. Poderá ser utilizado pelas empresas que possuam, 
                    linha = linha + " ".PadRight(2, " ")

                    '   Dar append da linha
                    QtRegistros53 += 1
                    ConteudoArquivoStringBuilder.AppendLine(linha)

                End If
            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra53NF-Emitida: " & Ex.Message)
        Finally

            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works day by day, writing each day's issued items first and then its received items.
    ''' </summary>
    Private Sub _registrosSintegra54(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                     ByVal DtFinal As Date, _
                                     ByVal DtInicio As Date)

        Dim DataReferencia As Date = Format(DtInicio, "dd/MM/yyyy")

        Try
            Do While DataReferencia <= DtFinal

                If DataReferencia > DtFinal Then Exit Do

                Call Me._registroSintegra54NFEmitida(ConteudoArquivoStringBuilder, DataReferencia)

                Call Me._registroSintegra54NFRecebida(ConteudoArquivoStringBuilder, DataReferencia)

                DataReferencia = DataReferencia.AddDays(1)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros Sintegra 54: " & Ex.Message)
        Finally

        End Try

    End Sub

    '   Atualização do Registro NF Emitida do Sintegra54

    Private Sub _registroSintegra54NFEmitida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                            ByVal DtReferencia As Date)

        ' One line per item, 126 characters (2+14+2+3+6+4+3+3+14+11+12+12+12+12+12+4). The
        ' CFOP comes from the item (CdCfopItem), not the note. Quantity is times 1000 in 11
        ' digits, so 2.5 gives 00000002500. Money is times 100 in 12 digits, and the discount
        ' is always zero.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim Sintegra54DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra54DAL._registroSintegra54NFEmitida(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            Do While NotasFiscaisDataReader.Read
                ' A null CST aborts the export before any field of the item is built.
                If NotasFiscaisDataReader.Item("NoSitTributaria") Is DBNull.Value Then
                    Throw New Exception()
                End If

                linha = String.Empty

                '    1         2               Identificação do Registro – Tipo 54
                linha = linha + "54"

                '    3         14              CNPJ do destinatário
                '    15        2               Código do Modelo do Documento Fiscal (ver tabela no Anexo VI)
                ' Versão 2.03 - Inclusão da informação de cupons fiscais 
                If NotasFiscaisDataReader.Item("NoTipoPessoa") = 1 Then
                    ' Person types 1, 2 and 3 all write the CNPJ/CPF left-filled with zeros to
                    ' 14; any other type writes 14 zeros.
                    linha = linha + Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                             .PadLeft(14, "0")
                ElseIf NotasFiscaisDataReader.Item("NoTipoPessoa") = 2 Or NotasFiscaisDataReader.Item("NoTipoPessoa") = 3 Then
                    linha = linha + Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                            .PadLeft(14, "0")
                Else
                    linha = linha + "0".PadLeft(14, "0")
                End If
                linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")

                '    17        3               Série do Documento Fiscal
                If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value OrElse NotasFiscaisDataReader.Item("DsSerie") = String.Empty Then
                    linha = linha + "   "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(3, " ")
                End If

                '    20        6               Número do Documento Fiscal
                linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadLeft(6, "0")

                '    26        4               Código Fiscal de Operações e Prestações (CFOP)
                linha = linha + NotasFiscaisDataReader.Item("CdCfopItem").ToString.PadLeft(4, "0")

                '    30        3               Código da Situação Tributária
                If NotasFiscaisDataReader.Item("NoTipo") = 1 Then
                    ' Only NoTipo 1 carries a CST; other rows write 000. CSTs longer than
                    ' three characters keep characters two to four, so 0102 gives 102. Shorter
                    ' ones are right-filled with zeros.
                    Dim DsSitTributaria As String = NotasFiscaisDataReader.Item("NoSitTributaria").ToString

                    If (DsSitTributaria.Length > 3) Then
                        linha = linha + DsSitTributaria.Substring(1, 3)
                    Else
                        linha = linha + DsSitTributaria.PadRight(3, "0")
                    End If
                Else
                    linha = linha + "0".PadRight(3, "0")
                End If

                '    33        3               Número do Item do Documento Fiscal - Neste campo, integrará a informação referente ao
                '                              número do item do documento fiscal, para discriminar a mercadoria ou serviço objeto da operação;	
                linha = linha + Format(NotasFiscaisDataReader.Item("NoItem"), "").PadLeft(3, "0")

                '    36        14              Código do Produto ou Serviço
                linha = linha + Format(NotasFiscaisDataReader.Item("CdProduto"), "").PadRight(14, " ")
                ' 
                '    50        11              Quantidade do Produto
                linha = linha + Format(NotasFiscaisDataReader.Item("QtUnidade") * 1000, "00000000000")

                '    61        12              Valor do Produto
                linha = linha + Format(NotasFiscaisDataReader.Item("VlItem") * 100, "000000000000")

                '    73        12             Valor do Desconto
                linha = linha + Format(0, "000000000000")

                '    85        12             Valor da Base do Calculo do ICMS 
                linha = linha + Format(NotasFiscaisDataReader.Item("VlBaseCalculo") * 100, "000000000000")

                '    97        12             Valor de ICMS-SUBST.CONTRIB
                If NotasFiscaisDataReader.Item("VlIcmsST") Is DBNull.Value Then
                    ' Null ST, IPI and rate columns are written as zeros instead of stopping
                    ' the export.
                    linha = linha + Format(0, "000000000000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlIcmsST") * 100, "000000000000")
                End If

                '    109       12             Valor do IPI
                If NotasFiscaisDataReader.Item("VlIPIItem") Is DBNull.Value Then
                    linha = linha + Format(0, "000000000000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlIPIItem") * 100, "000000000000")
                End If

                '    121       4               Alíquota de ICMS
                If NotasFiscaisDataReader.Item("TxIcms") Is DBNull.Value Then
                    linha = linha + Format(0, "0000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("TxIcms") * 100, "0000")
                End If

                ' Counted before the append so that record 90 matches the lines written.
                QtRegistros54 += 1

                'Adicionamos os registros
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra54NF-Emitido: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '   Atualização do Registro NF Recebida do Sintegra54

    Private Sub _registroSintegra54NFRecebida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                                                    ByVal DtReferencia As Date)
        ' Received items, same 126-character layout. A null CST becomes an empty string and is
        ' written as 000. The note number keeps its last six digits. The ICMS base is rounded
        ' to two decimals before the times 100, and the ST field is always zero.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim SitTributaria As String
        Dim Sintegra54DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra54DAL._registroSintegra54NFRecebida(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            Do While NotasFiscaisDataReader.Read

                linha = String.Empty

                '    1         2               Identificação do Registro – Tipo 54
                linha = linha + "54"

                '    3         14              CNPJ do Fornecedor do Produto
                If NotasFiscaisDataReader.Item("NoTipoPessoa") = 1 Then
                    linha = linha + Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                            .PadLeft(14, "0")
                ElseIf NotasFiscaisDataReader.Item("NoTipoPessoa") = 2 Or NotasFiscaisDataReader.Item("NoTipoPessoa") = 3 Then
                    linha = linha + Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                            .PadLeft(14, "0")
                Else
                    linha = linha + "0".PadLeft(14, "0")
                End If

                '    15        2               Código do Modelo do Documento Fiscal (ver Anexo VI)
                linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")

                '    17        3               Série do Documento Fiscal
                If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value OrElse NotasFiscaisDataReader.Item("DsSerie") = String.Empty Then
                    linha = linha + "   "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(3, " ")
                End If

                '    20        6               Número do Documento Fiscal
                If Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) > 6 Then

                    linha = linha + Mid(Format(NotasFiscaisDataReader.Item("NoNota"), ""), Len(Format(NotasFiscaisDataReader.Item("NoNota"), "")) - 5, 6)
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("NoNota"), "").PadLeft(6, "0")
                End If


                '    26      4                 Código Fiscal de Operações e Prestações (CFOP)
                If NotasFiscaisDataReader.Item("CdCfop") Is DBNull.Value Then
                    ' A row without a CFOP aborts the whole export.
                    Throw New Exception()
                Else
                    linha = linha + NotasFiscaisDataReader.Item("CdCfop").ToString.PadLeft(4, "0")
                End If

                '    30        3               Código da Situação Tributária
                SitTributaria = NotasFiscaisDataReader.Item("NoSitTributaria").ToString
                If (SitTributaria.Length > 3) Then
                    linha = linha + SitTributaria.Substring(1, 3)
                Else
                    linha = linha + SitTributaria.PadRight(3, "0")
                End If

                '    33        3               Número do Item do Documento Fiscal
                linha = linha + Format(NotasFiscaisDataReader.Item("NoItem"), "").PadLeft(3, "0")

                '    36        14              Código do Produto ou Serviço
                linha = linha + Format(NotasFiscaisDataReader.Item("CdProdutoItem"), "").PadRight(14, " ")
                ' 
                '    50        11              Quantidade do Produto
                linha = linha + Format(NotasFiscaisDataReader.Item("QtUnidadeItem") * 1000, "00000000000")
                '    61        12              Valor do Produto
                linha = linha + Format(NotasFiscaisDataReader.Item("VlTotal") * 100, "000000000000")

                '    73        12              Valor do Desconto
                linha = linha + Format(0, "000000000000")

                '    85        12              Valor da Base do Calculo do ICMS 
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("VlBaseCalculoIcms"), 2) * 100, "000000000000")

                '    97        12              Valor de ICMS-SUBST.CONTRIB - (b-29)
                linha = linha + Format(0, "000000000000")

                '    109       12              Valor do IPI
                ' b-29 inicio
                If Contexto.EmpresaUsuariaBO.IcIncluirSTNoRegistro54DoSintegra Then
                    ' When the company flag IcIncluirSTNoRegistro54DoSintegra is set, the IPI
                    ' field is written as zero; otherwise it carries the item's IPI.
                    linha = linha + Format(0, "000000000000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader.Item("VlIPIItem") * 100, "000000000000")
                End If
                ' b-29 fim

                '    121       4               Alíquota de ICMS
                linha = linha + Format(NotasFiscaisDataReader.Item("TxIcms") * 100, "0000")

                ' Counted before the append so that record 90 matches the lines written.
                QtRegistros54 += 1

                'Adicionamos os registros

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra54 NF Recebido: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    '''   Solicitação 3815
    ''' </summary>
    Public Function ObterValorProdutosST(ByVal NoEntrada As Integer, _
                                         ByVal IcIncluirCST060 As Boolean) As Decimal
        ' Sums VlTotalItem over the entry's items whose CST is 010, 110, 030 or 070, plus 060
        ' when IcIncluirCST060 is True. Items 010 = 100 and 060 = 50 give 150 with the flag
        ' and 100 without it. Returns 0 when nothing matches.
        Dim Sintegra54DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim Lista As List(Of SintegraBO.ObterValorProdutosSTVO) = New List(Of SintegraBO.ObterValorProdutosSTVO)
        Dim VlRetorno As Decimal

        Try

            Reader = Sintegra54DAL._ObterValorProdutosST(Me.BDados, Contexto.CdPessoaUsuaria, NoEntrada)

            ' All rows are copied to a list and the reader is closed before summing.
            Do While Reader.Read

                Dim Vo As SintegraBO.ObterValorProdutosSTVO = New SintegraBO.ObterValorProdutosSTVO

                With Vo
                    If Reader.Item("NoSitTributaria") IsNot System.DBNull.Value Then
                        .NoSitTributaria = Reader.Item("NoSitTributaria")
                    Else
                        ' A null CST becomes empty and matches no case, so that item's value
                        ' is left out of the sum.
                        .NoSitTributaria = String.Empty
                    End If

                    If Reader.Item("VlTotalItem") IsNot System.DBNull.Value Then
                        .VlTotalItem = Reader.Item("VlTotalItem")
                    Else
                        .VlTotalItem = String.Empty
                    End If

                End With

                Lista.Add(Vo)

            Loop

            If Reader IsNot Nothing Then
                Reader.Close()
            End If

            For Each Vo As SintegraBO.ObterValorProdutosSTVO In Lista
                If IcIncluirCST060 Then
                    Select Case Vo.NoSitTributaria
                        Case "010", "110", "030", "060", "070"

                            VlRetorno = VlRetorno + Vo.VlTotalItem

                        Case Else
                            ' Segue o código e não retorna os valores!

                    End Select
                Else
                    Select Case Vo.NoSitTributaria
                        Case "010", "110", "030", "070"

                            VlRetorno = VlRetorno + Vo.VlTotalItem

                        Case Else
                            ' Segue o código e não retorna os valores!

                    End Select
                End If
            Next

        Catch Ex As Exception

            Throw New Exception("Houve um erro quando estava sendo gerado os registro Obter Valor de Produtos ST: " & Ex.Message)

        Finally
            ' Covers the path where reading throws before the close above.
            If Reader IsNot Nothing Then
                Reader.Close()
            End If

        End Try

        Return VlRetorno

    End Function

    '   Geração do Registro Tipo 60
    '       Separação dos registros 60M, 60A, 60D e 60I por ECF e redução Z
    '------------------------------------------------------------

    Private Sub _registroSintegra60CF(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                      ByVal DtFinal As Date, _
                                      ByVal DtInicio As Date, _
                                      ByVal TipoTotEcfIcms As Integer)

        ' Reads one row per ECF and reduction Z in the period. For each row it then writes the
        ' 60M, 60A, 60D and 60I lines, in that order.
        Dim Sintegra60CF_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Dim registros As List(Of SintegraBO.Registro60CFSintegraVO) = New List(Of SintegraBO.Registro60CFSintegraVO)

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra60CF_DAL._registroSintegra60CF(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Do While NotasFiscaisDataReader.Read
                Dim row As SintegraBO.Registro60CFSintegraVO = New SintegraBO.Registro60CFSintegraVO()

                With row
                    If NotasFiscaisDataReader("DtMovimento") IsNot System.DBNull.Value Then
                        .DtMovimento = NotasFiscaisDataReader("DtMovimento")
                    Else
                        .DtMovimento = String.Empty
                    End If

                    If NotasFiscaisDataReader("NoSerie") IsNot System.DBNull.Value Then
                        .NoSerie = NotasFiscaisDataReader("NoSerie")
                    Else
                        .NoSerie = String.Empty
                    End If

                    If NotasFiscaisDataReader("NoImpressora") IsNot System.DBNull.Value Then
                        .NoImpressora = NotasFiscaisDataReader("NoImpressora")
                    Else
                        .NoImpressora = String.Empty
                    End If

                    '   Contador de Reduções Z 
                    If NotasFiscaisDataReader("QtContReducoes") IsNot System.DBNull.Value Then
                        .QtContReducoes = NotasFiscaisDataReader("QtContReducoes")
                    Else
                        .QtContReducoes = String.Empty
                    End If

                End With

                registros.Add(row)
            Loop

            ' The list is filled and the reader closed before the per-ECF queries run. Those
            ' queries then find no reader from this method still open on the shared
            ' connection.
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If

            For Each vo As SintegraBO.Registro60CFSintegraVO In registros
                '60M
                _registroSintegra60CFM(ConteudoArquivoStringBuilder, vo.DtMovimento, vo.NoImpressora, Convert.ToInt32(vo.QtContReducoes))
                '60A
                _registroSintegra60CFA(ConteudoArquivoStringBuilder, vo.DtMovimento, vo.NoImpressora, Convert.ToInt32(vo.QtContReducoes), TipoTotEcfIcms)
                '60D
                _registroSintegra60CFD(ConteudoArquivoStringBuilder, vo.DtMovimento, vo.NoImpressora, Convert.ToInt32(vo.QtContReducoes))
                '60I
                _registroSintegra60CFI(ConteudoArquivoStringBuilder, vo.DtMovimento, vo.NoImpressora, Convert.ToInt32(vo.QtContReducoes))
            Next

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60-CF: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Master line per ECF and reduction Z, 126 characters (2+1+8+20+3+2+6+6+6+3+16+16+37).
    ''' </summary>
    Private Sub _registroSintegra60CFM(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                          ByVal DtMovimento As Date,
                                          ByVal NoImpressora As String,
                                          ByVal QtContReducoes As Integer)

        Dim Sintegra As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra._registroSintegra60CFM(Me.BDados, Contexto.CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)

            Do While NotasFiscaisDataReader.Read
                Dim linha As String = String.Empty

                linha += "60"
                linha += "M"
                linha += Format(NotasFiscaisDataReader("DtEmissao"), "yyyyMMdd")

                If NotasFiscaisDataReader("NoSerie") Is System.DBNull.Value OrElse NotasFiscaisDataReader("NoSerie") = String.Empty Then
                    linha += " ".PadRight(20, " ")
                Else
                    linha += Format(NotasFiscaisDataReader("NoSerie"), "").PadRight(20, " ")
                End If
                ' 33         3               Número de Ordem sequencial dado pela ECF ao equipamento 
                linha += NoImpressora.ToString.PadLeft(3, "0")

                ' The document model is fixed as 2D.
                linha += "2D"
                linha += NotasFiscaisDataReader("NoCupomFiscalInicial").ToString.PadLeft(6, "0")
                linha += Format(NotasFiscaisDataReader("NoCupomFiscalFinal"), "").PadLeft(6, "0")

                linha += NotasFiscaisDataReader("QtContReducoes").ToString.PadLeft(6, "0")

                linha += NotasFiscaisDataReader("NoContadorReinicioDeOperacao").ToString.PadLeft(3, "0")

                ' Gross sale is the final grand total minus the initial one, times 100. Going
                ' from 1000.00 to 1250.50 gives 0000000000025050.
                linha += Format((NotasFiscaisDataReader("VlGTotalFinal") - NotasFiscaisDataReader("VlGTotalInicial")) * 100, "0000000000000000")

                ' The final grand total alone, times 100, in 16 digits.
                linha += Format((NotasFiscaisDataReader("VlGTotalFinal") * 100), "0000000000000000")
                linha += "".ToString.PadLeft(37, " ")

                QtRegistros60M += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60CFM: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Analytic lines per ECF and reduction Z. There are six fixed totalizers (F, I, N, CANC,
    ''' DESC, ISS) and sixteen aliquot totalizers T01 to T16. Each gives a line of 126
    ''' characters (2+1+8+20+4+12+79), but only when its value is above zero.
    ''' </summary>
    Private Sub _registroSintegra60CFA(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                          ByVal DtMovimento As Date,
                                          ByVal NoImpressora As String,
                                          ByVal QtContReducoes As Integer,
                                          ByVal TipoTotEcfIcms As Integer)

        Dim Sintegra As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim linha As String
        Dim qtTSintegra As Integer
        Dim vlSubtotalTSintegraX As Decimal
        Dim alTSintegraX As String

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra._registroSintegra60CFA(Me.BDados, Contexto.CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)

            Do While NotasFiscaisDataReader.Read

                ' 22 = 6 fixed totalizers + 16 aliquot totalizers.
                qtTSintegra = 22

                For [alias] As Integer = 1 To qtTSintegra
                    ' Reset every pass so that a totalizer skipped by its type check writes
                    ' nothing. alTSintegraX is not reset, but it is read only when this value
                    ' was set in the same pass.
                    vlSubtotalTSintegraX = Nothing

                    Select Case [alias]

                        Case 1
                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlSubTrib")
                            alTSintegraX = "F"

                        Case 2
                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlIsentas")
                            alTSintegraX = "I"

                        Case 3

                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlNaoIncidencia")
                            alTSintegraX = "N"

                        Case 4
                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlCancelamentos")
                            alTSintegraX = "CANC"

                        Case 5
                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlDescontos")
                            alTSintegraX = "DESC"

                        Case 6
                            vlSubtotalTSintegraX = NotasFiscaisDataReader("VlServicos")
                            alTSintegraX = "ISS"

                        Case 7
                            ' Aliquot totalizers count only when their type equals
                            ' TipoTotEcfIcms. The code written is the rate times 100, so 18
                            ' gives 1800.
                            If NotasFiscaisDataReader("TpT01") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT01")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT01") * 100, "0000")
                            End If

                        Case 8
                            If NotasFiscaisDataReader("TpT02") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT02")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT02") * 100, "0000")
                            End If

                        Case 9
                            If NotasFiscaisDataReader("TpT03") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT03")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT03") * 100, "0000")
                            End If

                        Case 10
                            If NotasFiscaisDataReader("TpT04") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT04")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT04") * 100, "0000")
                            End If

                        Case 11
                            If NotasFiscaisDataReader("TpT05") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT05")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT05") * 100, "0000")
                            End If

                        Case 12
                            If NotasFiscaisDataReader("TpT06") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT06")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT06") * 100, "0000")
                            End If

                        Case 13
                            If NotasFiscaisDataReader("TpT07") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT07")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT07") * 100, "0000")
                            End If

                        Case 14
                            If NotasFiscaisDataReader("TpT08") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT08")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT08") * 100, "0000")
                            End If

                        Case 15
                            If NotasFiscaisDataReader("TpT09") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT09")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT09") * 100, "0000")
                            End If

                        Case 16
                            If NotasFiscaisDataReader("TpT10") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT10")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT10") * 100, "0000")
                            End If

                        Case 17
                            If NotasFiscaisDataReader("TpT11") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT11")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT11") * 100, "0000")
                            End If

                        Case 18
                            If NotasFiscaisDataReader("TpT12") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT12")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT12") * 100, "0000")
                            End If

                        Case 19
                            If NotasFiscaisDataReader("TpT13") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT13")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT13") * 100, "0000")
                            End If

                        Case 20
                            If NotasFiscaisDataReader("TpT14") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT14")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT14") * 100, "0000")
                            End If

                        Case 21
                            If NotasFiscaisDataReader("TpT15") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT15")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT15") * 100, "0000")
                            End If

                        Case 22
                            If NotasFiscaisDataReader("TpT16") = TipoTotEcfIcms Then
                                vlSubtotalTSintegraX = NotasFiscaisDataReader("VlT16")
                                alTSintegraX = Format(NotasFiscaisDataReader("AlT16") * 100, "0000")
                            End If

                    End Select

                    ' Zero and negative subtotals produce no line.
                    If vlSubtotalTSintegraX > 0 Then

                        linha = String.Empty

                        '   Identificação do Registro – Tipo 60
                        linha += "60"
                        linha += "A"

                        linha += Format(NotasFiscaisDataReader("DtEmissao"), "yyyyMMdd")

                        If NotasFiscaisDataReader("NoSerie") Is System.DBNull.Value OrElse NotasFiscaisDataReader("NoSerie") = System.String.Empty Then
                            linha += " ".ToString.PadRight(20, " ")
                        Else
                            linha += Format(NotasFiscaisDataReader("NoSerie"), "").PadRight(20, " ")
                        End If

                        linha = linha + alTSintegraX.ToString.PadRight(4, " ")
                        linha = linha + Format(vlSubtotalTSintegraX * 100, "000000000000")
                        linha = linha + "".ToString.PadLeft(79, " ")

                        QtRegistros60A += 1
                        ConteudoArquivoStringBuilder.AppendLine(linha)

                    End If

                Next
            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60CFA: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Daily summary per product, 126 characters (2+1+8+20+14+13+16+16+4+13+19).
    ''' </summary>
    Private Sub _registroSintegra60CFD(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                         ByVal DtMovimento As Date,
                                         ByVal NoImpressora As String,
                                         ByVal QtContReducoes As Integer)

        Dim Sintegra60CF_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra60CF_DAL._registroSintegra60CFD(Me.BDados, Contexto.CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)

            Do While NotasFiscaisDataReader.Read
                Dim linha As String

                linha = String.Empty

                'Identificação do Registro – Tipo 60
                linha = linha + "60"
                linha += "D"
                linha += Format(NotasFiscaisDataReader("DtMovimento"), "yyyyMMdd")

                If NotasFiscaisDataReader("NoSerie") Is System.DBNull.Value OrElse NotasFiscaisDataReader("NoSerie") = String.Empty Then
                    linha += " ".PadRight(20, " ")
                Else
                    linha += Format(NotasFiscaisDataReader("NoSerie"), "").PadRight(20, " ")
                End If

                linha += Format(NotasFiscaisDataReader("CdProduto"), "").PadRight(14, " ")

                ' Quantity is times 1000 in 13 digits, so 2.5 gives 0000000002500.
                linha = linha + Format(NotasFiscaisDataReader("QtTotal") * 1000, "0000000000000")

                linha = linha + Format(NotasFiscaisDataReader("VlTotal") * 100, "0000000000000000")

                ' The base is VlTotal times TxBaseCalculo percent, in cents: 10.00 at 100
                ' gives 1000. When the base rate is above zero but the base rounds under one
                ' cent, 1 is written instead of 0.
                If NotasFiscaisDataReader("TxBaseCalculo") > 0 AndAlso Math.Round((NotasFiscaisDataReader("VlTotal") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * 100), 2) < 1 Then
                    linha = linha + Format(1, "0000000000000000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader("VlTotal") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * 100, "0000000000000000")
                End If

                ' NoTribIcms 4 gives I, 5 and 8 give N, 6 gives F and a dash gives ISS, each
                ' padded to four. Any other value writes the rate times 100, so 18 gives 1800.
                Select Case NotasFiscaisDataReader("NoTribIcms")
                    Case "4"
                        linha = linha + "I".ToString.PadRight(4, " ")
                    Case "5"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "6"
                        linha = linha + "F".ToString.PadRight(4, " ")
                    Case "8"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "-"
                        linha = linha + "ISS".ToString.PadRight(4, " ")
                    Case Else
                        linha = linha + Format(NotasFiscaisDataReader("TxIcms") * 100, "0000")
                End Select
                ' ICMS is VlTotal times base percent times rate percent, in cents: 10.00 at
                ' 100% and 18% gives 180. With positive base and ICMS rates, an ICMS under one
                ' cent writes 1. This check does not round first,
                ' unlike the base check above.
                If NotasFiscaisDataReader("TxBaseCalculo") > 0 And NotasFiscaisDataReader("TxIcms") > 0 And (NotasFiscaisDataReader("VlTotal") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * (NotasFiscaisDataReader("TxIcms") / 100) * 100) < 1 Then
                    linha = linha + Format(1, "0000000000000")
                Else
                    linha = linha + Format(NotasFiscaisDataReader("VlTotal") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * (NotasFiscaisDataReader("TxIcms") / 100) * 100, "0000000000000")
                End If
                linha = linha + " ".PadLeft(19, " ")
                QtRegistros60D += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60CFD: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' One line per coupon item, 126 characters (2+1+8+20+2+6+3+14+13+13+12+4+12+16).
    ''' </summary>
    Private Sub _registroSintegra60CFI(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                         ByVal DtMovimento As Date,
                                         ByVal NoImpressora As String,
                                         ByVal QtContReducoes As Integer)

        Dim Sintegra60CF_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra60CF_DAL._registroSintegra60CFI(Me.BDados, Contexto.CdPessoaUsuaria, DtMovimento, NoImpressora, QtContReducoes)

            Do While NotasFiscaisDataReader.Read
                Dim linha As String
                linha = String.Empty

                ' 1         2               Identificação do Registro – Tipo 60
                linha = linha + "60"
                '   3         1               Indicador do item do Cupom Fiscal
                linha += "I"
                linha += Format(NotasFiscaisDataReader("DtMovimento"), "yyyyMMdd")

                If NotasFiscaisDataReader("NoSerie") Is System.DBNull.Value OrElse NotasFiscaisDataReader("NoSerie") = String.Empty Then
                    linha += " ".PadRight(20, " ")
                Else
                    linha += NotasFiscaisDataReader("NoSerie").ToString.PadRight(20, " ")
                End If
                linha += "2D"
                ' Coupon number takes 6 digits and item number 3, both zero-filled by the
                ' format.
                linha += Format(NotasFiscaisDataReader("NoCupomFiscal"), "000000")

                linha += Format(NotasFiscaisDataReader("NoItem"), "000")

                linha += Format(NotasFiscaisDataReader("CdProduto"), "").PadRight(14, " ")

                ' Item value is quantity times unit price, in cents: 2 at 4.50 gives
                ' 0000000000900.
                linha = linha + Format(NotasFiscaisDataReader("QtUnidade") * 1000, "0000000000000")
                linha = linha + Format(NotasFiscaisDataReader("QtUnidade") * NotasFiscaisDataReader("VlUnitVenda") * 100, "0000000000000")

                ' The base applies TxBaseCalculo percent to the item value. The ICMS below
                ' also applies TxIcms percent, and neither has a one-cent minimum here.
                linha = linha + Format(NotasFiscaisDataReader("QtUnidade") * NotasFiscaisDataReader("VlUnitVenda") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * 100, "000000000000")

                Select Case NotasFiscaisDataReader("NoTribIcms")
                    Case "4"
                        linha = linha + "I".ToString.PadRight(4, " ")
                    Case "5"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "6"
                        linha = linha + "F".ToString.PadRight(4, " ")
                    Case "8"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "-"
                        linha = linha + "ISS".ToString.PadRight(4, " ")
                    Case Else
                        linha = linha + Format(NotasFiscaisDataReader("TxIcms") * 100, "0000")
                End Select

                linha += Format(NotasFiscaisDataReader("QtUnidade") * NotasFiscaisDataReader("VlUnitVenda") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * (NotasFiscaisDataReader("TxIcms") / 100) * 100, "000000000000")
                linha += " ".PadRight(16, " ")
                QtRegistros60I += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60CFI: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '   Solicitação 3986

    Private Sub _registroSintegra60CFR(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                       ByVal DtInicio As Date,
                                       ByVal DtFinal As Date)

        ' Monthly summary per product, one line of 126 characters (2+1+6+14+13+16+16+4+54).
        ' Each line is dated by the row's own DtMovimento as MMyyyy.
        Dim Sintegra60CF_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        ' Also cleared by ZerarQtRegistros; here it restarts the count for this group.
        QtRegistros60R = 0


        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra60CF_DAL._registroSintegra60CFR(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Do While NotasFiscaisDataReader.Read
                Dim linha As String

                linha = String.Empty

                'Identificação do Registro – Tipo 60
                linha = linha + "60"

                linha += "R"
                linha += Format(NotasFiscaisDataReader("DtMovimento"), "MMyyyy")

                linha += Format(NotasFiscaisDataReader("CdProduto"), "").PadRight(14, " ")

                linha = linha + Format(NotasFiscaisDataReader("QtTotal") * 1000, "0000000000000")

                linha = linha + Format(NotasFiscaisDataReader("VlTotal") * 100, "0000000000000000")

                ' Base in cents is VlTotal times TxBaseCalculo percent. Unlike 60D, there is
                ' no one-cent minimum.
                linha = linha + Format(NotasFiscaisDataReader("VlTotal") * (NotasFiscaisDataReader("TxBaseCalculo") / 100) * 100, "0000000000000000")

                Select Case NotasFiscaisDataReader("NoTribIcms")
                    Case "4"
                        linha = linha + "I".ToString.PadRight(4, " ")
                    Case "5"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "6"
                        linha = linha + "F".ToString.PadRight(4, " ")
                    Case "8"
                        linha = linha + "N".ToString.PadRight(4, " ")
                    Case "-"
                        linha = linha + "ISS".ToString.PadRight(4, " ")
                    Case Else
                        linha = linha + Format(NotasFiscaisDataReader("TxIcms") * 100, "0000")
                End Select
                linha = linha + " ".PadLeft(54, " ")

                QtRegistros60R += 1
                ' reg is not part of the record 90 totals.
                reg += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra60CFR: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '----------
    ' Registro Sintegra 61
    '----------

    Private Function _registroSintegra61N(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                          ByVal DtFinal As Date, _
                                          ByVal DtInicio As Date)
        ' Works day by day, with one call per day for the notes issued on it.
        Dim DataReferencia As Date = Format(DtInicio, "dd/MM/yyyy")


        Try

            Do While DataReferencia <= DtFinal

                If DataReferencia > DtFinal Then Exit Do

                ' Efetuando a inclusão das informações do Registro Tipo 61 NFs Emitidas

                Call Me._registroSintegra61NFEmitida(ConteudoArquivoStringBuilder, DataReferencia)

                DataReferencia = DataReferencia.AddDays(1)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros Sintegra 61N: " & Ex.Message)
        Finally

        End Try

    End Function


    '   Atualização do Registro NF Emitida do Sintegra61
    '------------------------------------------------------

    Private Sub _registroSintegra61NFEmitida(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                                            ByVal DtReferencia As Date)

        ' Daily summary of consumer notes, 126 characters
        ' (2+14+14+8+2+3+2+6+6+13+13+12+13+13+4+1). The CNPJ and registration are always
        ' blank. The ICMS value takes 12 digits while the other money fields take 13, and the
        ' rate is rounded before formatting.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim Sintegra61_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo 61
            NotasFiscaisDataReader = Sintegra61_DAL._registroSintegra61N(Me.BDados, Contexto.CdPessoaUsuaria, DtReferencia)

            Do While NotasFiscaisDataReader.Read

                linha = String.Empty

                '    1         2               Identificação do Registro - Tipo "61"

                linha = linha + "61"

                '	 3 16		n(14)		CNPJ – sempre informar brancos
                linha = linha + " ".PadRight(14, " ")

                '	  17 30	    a ou n(14)	    Inscrição Estadual – sempre informar brancos
                linha = linha + " ".PadRight(14, " ")

                '	  31 38	    n(08)	        Data de Emissão - Atenção aos Arts. 20, 23 e 32 da Portaria CAT 162/01.
                '                               O Art. 20, inciso III permite o lançamento diário. O Art. 23 determina
                '                               o registro de emissão de cupom-fiscal. O Art. 32 dispensa o registro de
                '                               Cupom Fiscal para as situações previstas.
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissao"), "yyyyMMdd")

                '   39 40		n(02)		Modelo do Documento Fiscal 01 – NINE – Nota Fiscal de
                '                               Venda a Consumidor 02 – 2 – Nota Fiscal 13 – CTR
                '                               – Conhecimento de Transporte Rodoviário de Cargas
                '                               14 – CTA – Conhec. de Transp. Aquaviário de Cargas
                '                               18 – ECF – Emissor de Cupom Fiscal 8B - ECF-SAT
                linha = linha & NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadLeft(2, "0")


                '	  41 43	        n(03)	    Número de Série do Documento Fiscal – Utilizar número de série do documento.
                '                               No caso de emissão por ECF, informar o mesmo número de Série da ECF
                '                               Revenda(010)
                Dim DsSerie As String = NotasFiscaisDataReader.Item("DsSerie").ToString
                ' An empty series writes 000; otherwise it is left-filled with zeros, so 1
                ' gives 001.
                If DsSerie = String.Empty OrElse DsSerie Is System.DBNull.Value Then
                    linha = linha + "000"
                Else
                    linha = linha + DsSerie.PadLeft(3, "0")
                End If

                '	                            “000” para Notas Fiscais de Venda a Consumidor Emitidas por Máquinas
                '	                            Registradoras e Processamentos de Dados.
                '	                            Armazenados em Eletronicamente (000)

                '	  44 46	        n(03)	    CÓDIGO do SubSérie ( “001” à “127” )
                Dim DsSubSerieECF As String = NotasFiscaisDataReader.Item("CdSubSerie").ToString
                ' The subseries takes two characters, with spaces when empty.
                If DsSubSerieECF = String.Empty OrElse DsSubSerieECF Is System.DBNull.Value Then
                    linha = linha + "  "
                Else
                    linha = linha + DsSubSerieECF.PadRight(2, " ")
                End If


                '	  47 52	        n(06)	    Número da Nota Fiscal Inicial – Número de Ordem dos Cupons Fiscais
                '	                            diários n° 000000 à  000999 (Portaria CAT 162/01)
                '               EXEMPLO: Caso o número informado possua 8 dígitos, será tirados os dois primeiros
                '               Caso seja vazio informar seis zeros para não dar erro no sistema do governo
                Dim NoNotaInicial As String = NotasFiscaisDataReader.Item("NoNotaInicial").ToString
                ' Fewer than six digits are left-filled with zeros, so an empty value gives
                ' 000000. Longer numbers keep the last six, so 12345678 gives 345678.
                If (NoNotaInicial.Length < 6) Then
                    linha = linha + NoNotaInicial.PadLeft(6, "0")
                Else
                    linha = linha + NoNotaInicial.Substring(NoNotaInicial.Length - 6, 6)
                End If

                '	  53 58	        n(06)	    Número da Nota Fiscal Final - Número de Ordem do Cupom Fiscal do último
                '                               registro do dia n° 000000 à 000999 ( Portaria CAT 162/01 )
                '               EXEMPLO: Caso o número informado possua 8 dígitos, será tirados os dois primeiros
                '               Caso seja vazio informar seis zeros para não dar erro no sistema do governo

                Dim NoNotaFinal As String = NotasFiscaisDataReader.Item("NoNotaFinal").ToString
                ' The same six-digit rule as the first number.
                If (NoNotaFinal.Length < 6) Then
                    linha = linha + NoNotaFinal.PadLeft(6, "0")
                Else
                    linha = linha + NoNotaFinal.Substring(NoNotaFinal.Length - 6, 6)
                End If

                '	  59 71	        n(13)	    Valor Total do Documento Fiscal (Contábil)
                linha = linha + Format(NotasFiscaisDataReader.Item("VlContabil") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posicões

                '	  72 84	        n(13)	    Base de Cálculo do ICMS
                linha = linha + Format(NotasFiscaisDataReader.Item("VlBaseCalculoIcms") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posicões

                '	  85 96	        n(12)       Valor do ICMS
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIcms") * 100, "000000000000")

                '	  97 109	    n(13)       Valor das Isentas ou Não-Tributadas
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIsentasOuNaoTributada") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posicões

                '	  110 122	    n(13)       Valor das Outras
                linha = linha + Format(NotasFiscaisDataReader.Item("VlOutras") * 100, "0000000000000") ' Solicitação 3297 modificação para 13 posicões

                ' 123 126	        n(04)       Alíquota do Imposto (2 decimais EX. 1750 = 17,5%)
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("TxIcms") * 100, 0), "0000")

                '               Branco. Poderá ser utilizado pelas empresas que 
                '               possuam, na linha do registro tipo 61, mais 10 posições para campos de uso
                '               interno do contribuinte..
                linha = linha + " "

                'Adicionamos os registros
                QtRegistros61 += 1

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra61N: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub


    '   Geração do Registro Tipo 61R
    '------------------------------------------------------

    Private Sub _registroSintegra61R(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                     ByVal DtFinal As Date, _
                                     ByVal DtInicio As Date)
        ' Monthly summary per product, 126 characters (2+1+6+14+13+16+16+4+54). The month
        ' comes from DtInicio, not from the row, so every line carries the start month even
        ' when the period covers more than one.
        Dim Sintegra61_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            'Efetuando a inclusão das informações do Registro Tipo 61R
            NotasFiscaisDataReader = Sintegra61_DAL._registroSintegra61R(Me.BDados, Contexto.CdPessoaUsuaria, DtInicio, DtFinal)

            Do While NotasFiscaisDataReader.Read

                Dim linha As String = String.Empty

                ' 	1 2	        n(02)	    Código do Tipo de Registro – Sempre informar 61.
                linha = linha + "61"

                '   3 3         a(01)       Discriminação do “Registro Tipo 61R” Modelo R.
                linha = linha + "R"

                ' 	4 9	        n(06)	    Mês e Ano do movimento - MMAAAA.
                linha = linha + Format(DtInicio, "MMyyyy")

                ' 	10 23	            a ou n(14)	    Código do Produto de Acordo com a Tabela do Fisco
                linha = linha + NotasFiscaisDataReader.Item("CdProduto").ToString.PadRight(14, " ")
                '	24 34	        n(11)	    Quantidade total acumulada do produto – terceiras casas decimais, sem a vírgula.
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("QtUnidade") * 1000, 0), "0000000000000")

                '	35 50	        n(16)	    Valor Total do Estoque de cada Produto - 2 casas decimais, sem vírgulas
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("VlTotal") * 100, 0), "0000000000000000")

                '	51 63	        n(16)	    Valor Total da Base de Cálculo – 13 posições inteiras + 2 posições decimais
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("VlBaseCalculo") * 100, 0), "0000000000000000")

                '	64 67	        n(04)	    Alíquota de ICMS
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("TxIcms") * 100, 0), "0000")

                '	68 125	        a ou n(58)	    Brancos – Completar com brancos.(CUSTOMIZADO MODELO R)
                linha = linha + " ".PadRight(54, " ")

                QtRegistros61R += 1

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra61R: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub

    '   Atualização do Registro 70
    '-----------------------------------------------------------------

    Private Sub _registroSintegra70(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal DtInicio As Date, ByVal DtFinal As Date)
        ' Transport document record. It is 126 characters
        ' (2+14+14+8+2+2+1+2+6+4+13+14+14+14+14+1+1) when the freight modality and the status
        ' are one character each.
        Dim linha As String
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing
        Dim FormatedCdCgcCpf As String
        Dim FormatedCdIEstRg As String
        Dim DsSerieDocFiscal As String
        Dim CdSubSerieDocFiscal As String
        Dim NoNota As String
        Dim Sintegra70_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra70_DAL._registroSintegra70(Me.BDados, Contexto.CdPessoaUsuaria, _
                DtInicio, DtFinal)

            Do While NotasFiscaisDataReader.Read
                linha = String.Empty

                '   1 2         n(02)	    Identificação do Registro – Tipo 70

                linha = linha + "70"

                ' Remove todos os possíveis marcadores do CNPJ ou CPF
                FormatedCdCgcCpf = Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)) _
                                                     .PadLeft(14, "0")

                '  3 16	        n(14)	    CNPJ do Emitente e da NF

                FormatedCdIEstRg = Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                'customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                'sair no SINTEGRA
                If FormatedCdIEstRg = String.Empty Then
                    ' An empty registration becomes ISENTO.
                    FormatedCdIEstRg = "ISENTO"
                End If

                '   17 30	    a ou n(14)  	Inscrição Estadual inválida ou não informada quando o Destinatário 
                '                               não for contribuinte do ICMS. 
                '                               Obs1: Se Contribuinte e não destacado o ICMS, informar dados válidos e gerar 
                '                               ocorrência com código de INFORMAÇÃO DE OPERAÇÕES SEM DESTAQUE DE ICMS, 
                '                               de importância 2 (FISCAL: sem repercussão na execução). 
                '                               Obs2: Não confundir o conteúdo deste Campo com o Tipo de Incrição do Destinatário 
                '                               (Campo 7 do Registro 34), caso este campo (Campo 7 do Reg34) seja 2 ou 3, 
                '                               informar o número da inscrição/RG contido neste campo (Campo 8 do Reg34)


                Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                    Case 1
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + "ISENTO        "
                    Case 2
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    Case 3
                        linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    Case Else
                        'Customizado para não dar erro, jogando
                        'como zeros o campo, que não é obrigatório.
                        linha = linha + Format("0", "").PadLeft(14, "0")
                        linha = linha + " ".PadRight(14, " ")
                End Select

                '   31 38	    n(08)	        Data de Lavratura do CT-e 
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissaoCtrc"), "yyyyMMdd")

                '   39 40	    a(02)	        Sigla da U.F.do Documento Fiscal
                linha = linha & NotasFiscaisDataReader.Item("DsSiglaUF").PadRight(2, "0")

                '	41 42	    n(02)	        Modelo do Documento Fiscal:
                '                               04 – Nota Fiscal Modelo 4
                '                               06 – Nota Fiscal Modelo 6 – Fatura de Serviço de Transporte Modelo 6

                '                               07 – Nota Fiscal Modelo 7 – Nota de Serviço de Transporte
                '                               08 – Conhecimento de Transporte Rodoviário de Carga Modelo 8
                linha = linha + NotasFiscaisDataReader.Item("CdModelo").ToString.PadLeft(2, "0")

                '	43 43	    a(01)	        Série do Documento Fiscal
                DsSerieDocFiscal = NotasFiscaisDataReader.Item("DsSerie").ToString

                ' DsSerie was read with ToString, so a null arrives as empty and writes one
                ' space.
                If DsSerieDocFiscal Is System.DBNull.Value OrElse DsSerieDocFiscal = String.Empty Then
                    linha = linha + " "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(1, " ")
                End If

                '   44 45	    a(02)	        SubSérie do Documento Fiscal
                CdSubSerieDocFiscal = NotasFiscaisDataReader.Item("CdSubSerie").ToString

                ' A null subseries likewise arrives as empty and writes two spaces.
                If CdSubSerieDocFiscal Is System.DBNull.Value OrElse CdSubSerieDocFiscal = String.Empty Then
                    linha = linha + "  "
                Else
                    linha = linha + CType(NotasFiscaisDataReader.Item("CdSubSerie"), String).ToString.PadRight(2, " ")
                End If

                '   46 51	    n(06)	Última nota fiscal emitida – Número de Ordem Crescente do Documento, limitado a 1 (hum) 
                '                       Documento por linha. Caso seja utilizado o mesmo número para máquinas registradoras, 
                '                       informar apenas no mês de dezembro de cada ano.

                NoNota = NotasFiscaisDataReader.Item("NoCtrc").ToString
                ' Numbers over six digits keep the last six; shorter ones are left-filled with
                ' zeros.
                If NoNota.Length > 6 Then
                    linha = linha + NoNota.Substring(NoNota.Length - 6, 6)
                Else
                    linha = linha + NoNota.PadLeft(6, "0")
                End If

                'CdCfop
                If NotasFiscaisDataReader.Item("CdCfop") Is DBNull.Value Then
                    ' A row without a CFOP aborts the whole export.
                    Throw New Exception()
                Else
                    linha = linha + CType(NotasFiscaisDataReader.Item("CdCfop"), String).PadLeft(4, "0")
                End If


                '         VlContabil
                linha = linha + Format(NotasFiscaisDataReader.Item("VlFrete") * 100, "0000000000000")

                '   Base de Cálculo do ICMS
                linha = linha + Format(NotasFiscaisDataReader.Item("VlBaseCalculoIcms") * 100, "00000000000000")

                '   Valor do ICMS
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIcms") * 100, "00000000000000")

                '   Valor das Isentas
                linha = linha + Format(NotasFiscaisDataReader.Item("VlIsenta") * 100, "00000000000000")

                '   Valor das Outras
                linha = linha + Format(NotasFiscaisDataReader.Item("VlOutras") * 100, "00000000000000")

                '   Modalidade do Frete
                linha = linha + CStr(NotasFiscaisDataReader.Item("NoModalidadeFrete"))


                '   Situação do CT-e
                linha = linha + CStr(NotasFiscaisDataReader.Item("DsStatusCTe"))

                QtRegistros70 += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra70: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub


    '   Atualização do Registro 71
    '-----------------------------------------------------------------

    Private Sub _registroSintegra71(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal DtInicio As Date, _
                                    ByVal DtFinal As Date)

        ' Transport-document detail, 126 characters
        ' (2+14+14+8+2+2+1+2+6+2+14+14+8+2+3+6+14+12). The transport document comes first,
        ' then the note it carries, ending with twelve blanks.
        Dim Sintegra71_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            Dim FormatedCdCgcCpf As String
            Dim FormatedCdIEstRg As String
            Dim DsSiglaUfNF As String
            Dim nf As String
            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra71_DAL._registroSintegra71(Me.BDados, Contexto.CdPessoaUsuaria, _
                                                                        DtInicio, DtFinal)
            Do While NotasFiscaisDataReader.Read
                Dim linha As String

                linha = String.Empty

                '   1 2	        n(02)	    Identificação do Registro – Tipo 71
                linha = linha + "71"

                '   3 16	        n(14)	    CNPJ do Emitente e da NF
                '   Inscrição Estadual inválida ou não informada quando o Fornecedor não for contribuinte do ICMS. 
                '   Obs1: Se o Fornecedor for contribuinte mas não tiver destacado o ICMS, informar dados válidos e gerar 
                '   ocorrência com código de INFORMAÇÃO DE OPERAÇÕES SEM DESTAQUE DE ICMS, de importância 2 (FISCAL: sem repercussão na execução). 
                '   Obs2: Não confundir o conteúdo deste Campo com o Tipo de Incrição do Fornecedor (Campo 7 do Registro 34), 
                '   caso este campo (Campo 7 do Reg34) seja 2 ou 3, informar o número da inscrição/RG contido neste campo (Campo 8 do Reg34)

                '  Retira todos os possíveis marcadores do CNPJ ou CPF
                FormatedCdCgcCpf = Comum.ValidarCampo.RetirarMarcadores(CType(NotasFiscaisDataReader.Item("CdCgcCpf"), String)).PadLeft(14, "0")

                '  Retira todos os possíveis caracteres da Inscrição Estadual
                FormatedCdIEstRg = BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRg").ToString)

                'customizado o CST para permitir que caso possua o Estado, haja inscrição estadual isenta para poder
                'sair no SINTEGRA
                If FormatedCdIEstRg = String.Empty Then
                    FormatedCdIEstRg = "ISENTO"
                End If

                '   17 30	    a ou n(14)  	Inscrição Estadual inválida ou não informada quando o Destinatário 
                '                               não for contribuinte do ICMS. 
                '                               Obs1: Se Contribuinte e não destacado o ICMS, informar dados válidos e gerar 
                '                               ocorrência com código de INFORMAÇÃO DE OPERAÇÕES SEM DESTAQUE DE ICMS, 
                '                               de importância 2 (FISCAL: sem repercussão na execução). 
                '                               Obs2: Não confundir o conteúdo deste Campo com o Tipo de Incrição do Destinatário 
                '                               (Campo 7 do Registro 34), caso este campo (Campo 7 do Reg34) seja 2 ou 3, 
                '                               informar o número da inscrição/RG contido neste campo (Campo 8 do Reg34)
                Select Case NotasFiscaisDataReader.Item("NoTipoPessoa")
                    Case 1
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + "ISENTO        "
                    Case 2
                        linha = linha + FormatedCdCgcCpf
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    Case 3
                        linha = linha + FormatedCdCgcCpf.PadLeft(14, "0")
                        linha = linha + FormatedCdIEstRg.PadRight(14, " ")
                    Case Else
                        'Customizado para não dar erro, jogando
                        'como zeros o campo, que não é obrigatório.
                        linha = linha + Format("0", "").PadLeft(14, "0")
                        linha = linha + " ".PadRight(14, " ")
                End Select

                '	31 38	    n(08)	        Data de Emissão do documento Fiscal
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissaoCtrc"), "yyyyMMdd")

                DsSiglaUfNF = NotasFiscaisDataReader.Item("DsSiglaUfNF").ToString

                If DsSiglaUfNF = String.Empty Then
                    linha = linha + DsSiglaUfNF.PadRight(2, " ")
                Else
                    '	39 40	    a(02)	        Sigla da U.F.do Documento Fiscal, devendo ser registrada “GO”
                    linha = linha + DsSiglaUfNF.PadRight(2, "0")
                End If


                '	41 42	    n(02)	        Modelo do Documento Fiscal
                linha = linha + NotasFiscaisDataReader.Item("CdModelo").ToString.PadLeft(2, "0")

                '	43 43	    a(01)	        Série do Documento Fiscal Se o contribuinte não possuir código de identificação
                '                               da série do documento fiscal, informar três espaços seguidos obedecendo ao layout
                If NotasFiscaisDataReader.Item("DsSerie") Is DBNull.Value Then
                    ' A null series gives one space and a null subseries two.
                    linha = linha + " "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSerie").ToString.PadRight(1, " ")
                End If

                '	44 45	    a(02)	        SubSérie do Documento Fiscal
                If NotasFiscaisDataReader.Item("CdSubSerie") Is DBNull.Value Then
                    linha = linha + "  "
                Else
                    linha = linha + CType(NotasFiscaisDataReader.Item("CdSubSerie"), String).ToString.PadRight(2, " ")
                End If

                '	46 51	    n(06)	        Número do Documento Fiscal
                linha = linha + Format(NotasFiscaisDataReader.Item("NoCtrc"), "").PadLeft(6, "0")

                '	52 53	    a(02)	        UF do Documento de Transporte 
                If NotasFiscaisDataReader.Item("DsSiglaUFNF") Is DBNull.Value Then
                    ' The state of the carried note, with two spaces when it is null.
                    linha = linha + "  "
                Else
                    linha = linha + NotasFiscaisDataReader.Item("DsSiglaUFNF").ToString.PadRight(2, " ")
                End If
                '	54 67	    n(14)	        CNPJ do Documento de Transporte
                linha = linha + BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdCgcCpfNF").ToString).PadLeft(14, "0")

                '	68	81	    n(14)	        Inscrição Estadual do Documento de Transporte
                linha = linha + BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(NotasFiscaisDataReader.Item("CdIEstRgNF").ToString).PadRight(14, " ")

                '	82	89	    n(08)	        Data de Emissão do Documento de Transporte
                linha = linha + Format(NotasFiscaisDataReader.Item("DtEmissaoNF"), "yyyyMMdd")

                '	90	91	    n(02)	        Modelo do Documento de Transporte
                linha = linha + NotasFiscaisDataReader.Item("DsModeloNF").ToString.PadRight(2, " ")

                '	92	94	    a(03)	        Série do Documento de Transporte
                linha = linha + NotasFiscaisDataReader.Item("DsSerieNF").ToString.PadRight(3, " ")

                '	95	100	    n(06)	        Número do Documento de Transporte
                nf = NotasFiscaisDataReader.Item("NoNf").ToString
                ' Note numbers over six digits keep the last six; shorter ones are left-filled
                ' with zeros.
                If nf.Length > 6 Then
                    linha = linha + nf.Substring(nf.Length - 6, 6)
                Else
                    linha = linha + nf.PadLeft(6, "0")
                End If

                '	101	114	    n(14)	        Valor mercadoria / frete
                linha = linha + Format(NotasFiscaisDataReader.Item("VlNf") * 100, "00000000000000")

                '	115	125	    a ou n(11)	    Brancos
                linha = linha + "            "

                QtRegistros71 += 1

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop

        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra71: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try

    End Sub


    '----------
    ' Registro Sintegra 74
    '----------

    Private Sub _registroSintegra74(ByRef DsSiglaUF As String, _
                                    ByVal DtInventarioEstoque As Date, _
                                    ByRef ConteudoArquivoStringBuilder As StringBuilder)
        ' Inventory record per product at DtInventarioEstoque, 126 characters
        ' (2+8+14+13+13+1+14+14+2+45).
        Dim Sintegra74_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim NotasFiscaisDataReader As Data.Common.DbDataReader = Nothing

        Try

            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            NotasFiscaisDataReader = Sintegra74_DAL._registroSintegra74(Me.BDados, Contexto.CdPessoaUsuaria, _
                DtInventarioEstoque)

            Do While NotasFiscaisDataReader.Read
                Dim linha As String

                ' Quantity is rounded to three decimals and written times 1000 in 13 digits;
                ' the value is rounded to cents in 13 digits. Ownership is fixed at 1, with a
                ' zero owner CNPJ, a blank registration and the emitter's state.
                linha = String.Empty

                ' 1	    2       n(02)            Identificação do Registro Tipo 74
                linha = linha + "74"

                ' 3	    10      n(08)            Data do Estoque em 31 de dezembro do ano anterior
                linha = linha + Format(DtInventarioEstoque, "yyyyMMdd")

                ' 11	24      a ou n(14)       Código do Produto ou Serviço
                linha = linha + Format(NotasFiscaisDataReader.Item("CdProduto"), "").PadRight(14, " ")
                '25	35	    n(11)	         Quantidade liquida de cada produto em estoque - Quantidade em 3 casas decimais, sem vírgula
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("QtEstoque") * 1000, 0), "0000000000000")

                '	36 49	n(14)	        Valor total dos produtos em estoque 13 posições inteiras + 2 posições decimais (Poderá ser
                '                           utilizado o custo médio)
                linha = linha + Format(Math.Round(NotasFiscaisDataReader.Item("VlTotal") * 100, 0), "0000000000000")

                '	50 50	n(01)	        Código de Posse das Mercadorias
                linha = linha + "1"
                '	51 64	n(14)	                CNPJ do proprietário das mercadorias
                '          Neste caso(1), preencha com zero 
                linha = linha + "0".PadRight(14, "0")

                '	65 78	a ou n(14)	            Inscrição Estadual complementar válida na UF do CNPJ aqui descrito
                linha = linha + " ".PadRight(14, " ")

                '	79 80	a(02)	                U.F da Posse das Mercadorias
                linha = linha + DsSiglaUF.PadRight(2, " ")

                '	81 125	a ou n(45)	            Brancos
                linha = linha + " ".PadRight(45, " ")

                QtRegistros74 += 1
                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop


        Catch Ex As Exception
            Throw New Exception("Houve un erro quando estava sendo gerado os registro Sintegra74: " & Ex.Message)
        Finally
            If NotasFiscaisDataReader IsNot Nothing Then
                NotasFiscaisDataReader.Close()
            End If
        End Try


    End Sub

    '-------------------------------------------
    ' Registro Sintegra 75

    Private Sub _registroSintegra75(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                    ByVal DtInicial As Date,
                                    ByVal DtFinal As Date,
                                    ByVal DtInventarioEstoque As Date?,
                                    ByVal IcSomenteCombustivel As Boolean)
        ' Product record for each product returned for the period, 126 characters
        ' (2+8+8+14+8+53+6+5+4+5+13). NCM is blank and the last 13 digits are zeros.
        Dim Sintegra75_DAL As ISintegraDAL = FabricaDeDados.FabricarSintegraDAL()
        Dim ProdutosDataReader As Data.Common.DbDataReader = Nothing

        Try
            Dim NmProduto As String
            'Efetuando a inclusão das informações do Registro Tipo NotaFiscaisFiscal
            ProdutosDataReader = Sintegra75_DAL._registroSintegra75(Me.BDados, Contexto.CdPessoaUsuaria,
                                                                    DtInicial, DtFinal, DtInventarioEstoque, IcSomenteCombustivel)
            Do While ProdutosDataReader.Read
                Dim linha As String

                linha = String.Empty

                '   1	2	    n(2)	        Código do registro – sempre informar 75.
                linha = linha + "75"

                '   3	10	    n(8)	        Data inicial a que a informação se refere - DAT_INI.
                linha = linha + Format(DtInicial, "yyyyMMdd")

                '   11	18	    n(8)	        Data final a que a informação se refere - DAT_FIN.
                linha = linha + Format(DtFinal, "yyyyMMdd")

                '   19	32	    a ou n(14)	    Código do produto	- COD_PROD
                linha = linha + Format(ProdutosDataReader.Item("CdProduto"), "").PadRight(14, " ")

                '   33	40	    n(8)	        NCM/SH ou TEC - Posição IPI/TIPI – Utilizar número válido na codificação NCM
                '                               ou de Sistema Harmonizado (SH) ou Tabela da TEC das alíquotas do Imposto de
                '                               Importação – utilizar no mínimo 4 dígitos. - COD_NCM.
                linha = linha + " ".PadRight(8, " ")
                '   41	93	    a(53)	        Descrição do produto - DESCR_PROD.
                NmProduto = Trim(ProdutosDataReader.Item("NmProduto").ToString)
                ' The name is trimmed, then padded or cut to 53.
                If NmProduto.Length < 53 Then
                    linha = linha + NmProduto.PadRight(53, " ")
                Else
                    linha = linha + NmProduto.Substring(0, 53)
                End If
                '	94  99	    a(06)	        Unidade de medida utilizada no inventário - UNID.
                linha = linha + Format(ProdutosDataReader.Item("CdUnidade"), "").PadRight(6, " ")

                ' Five zeros fill the IPI rate.
                linha = linha + "".ToString.PadRight(5, "0")

                '   Alíquota de ICMS 9999 = 99,99% 
                If ProdutosDataReader.Item("TxIcms") Is DBNull.Value Then
                    linha = linha + Format(0, "0000")
                Else
                    linha = linha + Format(ProdutosDataReader.Item("TxIcms") * 100, "0000")
                End If

                ' The reduction is 100 minus TxBaseCalculo, times 100, so a base of 61.11
                ' gives 03889. A null or zero base writes 00000.
                If ProdutosDataReader.Item("TxBaseCalculo") Is DBNull.Value Then
                    linha = linha + Format(0, "00000") '# Solicitação n 3308
                ElseIf ProdutosDataReader.Item("TxBaseCalculo") = 0 Then
                    linha = linha + Format(0, "00000") '# Solicitação n 3308
                Else
                    linha = linha + Format((100 - ProdutosDataReader.Item("TxBaseCalculo")) * 100, "00000")
                End If

                linha = linha + "0".PadLeft(13, "0")

                QtRegistros75 += 1
                reg += 1

                ConteudoArquivoStringBuilder.AppendLine(linha)

            Loop


        Catch Ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registro Sintegra75: " & Ex.Message)
        Finally
            If ProdutosDataReader IsNot Nothing Then
                ProdutosDataReader.Close()
            End If
        End Try

    End Sub


    '   Atualização do Registro Tipo 90

    Private Sub _registroSintegra90(ByRef ConteudoArquivoStringBuilder As StringBuilder, _
                                    ByVal PessoaEmitenteBO As PessoaBO)

        ' Totals record. Each line is "90" + CNPJ + registration, which is 30 characters with
        ' a 14-digit CNPJ. Then comes a type code and an 8-digit count for each record type
        ' that produced lines. Last come "99" with the grand total, spaces to column 125 and
        ' the line number in column 126.
        Dim linha As String
        Dim linha2 As String

        linha = String.Empty
        linha2 = String.Empty

        linha = linha + "90"


        ' Remove todos os possíveis marcadores do CNPJ ou CPF
        linha = linha + BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdCgcCpf)

        '   Inscrição Estadual da Empresa
        linha = linha + BriviLio.Valor.Comum.ValidarCampo.RetirarMarcadores(PessoaEmitenteBO.CdIEstRg) _
                          .PadRight(14, " ")
        ' Kept so that a continuation line starts again with the same 90 + CNPJ + registration
        ' prefix.
        linha2 = linha

        ' TotalizadorRegistro and TotalizadorRegistro61 are only assigned further down, just
        ' before their own pairs are added.
        Dim TotalizadorRegistro As Integer
        Dim TotalizadorRegistro61 As Integer
        Dim NumLinha As Integer = 0

        If QtRegistros50 > 0 Then
            ' A line is closed once it passes 105 characters. With a 30-character prefix,
            ' eight pairs of 10 give 110, so at most eight type counts fit on one line. Adding
            ' "99" and its 8 digits gives 120; padding to 125 and the line digit gives the 126
            ' of every record.
            If Len(linha) > 105 Then
                NumLinha += 1
                ' The total is every counted line, plus the type 90 lines so far, plus 2 for
                ' records 10 and 11.
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                ' Spaces fill up to column 125. Column 126 takes the number of this type 90
                ' line as one digit.
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            ' Types with a zero count are left out of the list entirely.
            linha = linha + "50" + Format(QtRegistros50, "00000000")
        End If

        If QtRegistros53 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "53" + Format(QtRegistros53, "00000000")
        End If

        If QtRegistros54 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "54" + Format(QtRegistros54, "00000000")
        End If

        ' All five 60 subtypes (M, A, D, I, R) are reported under a single 60 count.
        TotalizadorRegistro = _
            QtRegistros60M + QtRegistros60A + QtRegistros60D + QtRegistros60I + QtRegistros60R

        If TotalizadorRegistro > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "60" + Format(TotalizadorRegistro, "00000000")
        End If

        ' Records 61 and 61R are reported under a single 61 count.
        TotalizadorRegistro61 = QtRegistros61 + QtRegistros61R
        If TotalizadorRegistro61 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "61" + Format(TotalizadorRegistro61, "00000000")
        End If

        If QtRegistros70 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "70" + Format(QtRegistros70, "00000000")
        End If

        If QtRegistros71 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "71" + Format(QtRegistros71, "00000000")
        End If

        If QtRegistros74 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "74" + Format(QtRegistros74, "00000000")
        End If

        If QtRegistros75 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "75" + Format(QtRegistros75, "00000000")
        End If

        If QtRegistros88 > 0 Then
            If Len(linha) > 105 Then
                NumLinha += 1
                linha += "99" + Format(QtRegistros50 +
                                       QtRegistros53 +
                                       QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                                       QtRegistros74 +
                                       QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")
                linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
                ConteudoArquivoStringBuilder.AppendLine(linha)

                linha = linha2

            End If
            linha = linha + "88" + Format(QtRegistros88, "00000000")
        End If


        ' The closing line always gets the 99 total, even when no type had lines. Example: 3
        ' lines of 50, 10 of 54 and a single type 90 line give 3 + 10 + 1 + 2 = 16, written as
        ' 00000016.
        NumLinha += 1
        linha += "99" + Format(QtRegistros50 +
                               QtRegistros53 +
                               QtRegistros54 + TotalizadorRegistro + TotalizadorRegistro61 + QtRegistros70 + QtRegistros71 +
                               QtRegistros74 +
                               QtRegistros75 + QtRegistros88 + NumLinha + 2, "00000000")


        '	Marcações - Completar com vazio
        linha = linha.PadRight(125, " ") + Format(NumLinha, "0")
        '	126	Num	Contador automático de linha de registro tipo 90
        ConteudoArquivoStringBuilder.AppendLine(linha)

    End Sub

    '   Zerar os registros para gerar

    Private Sub ZerarQtRegistros()
        ' Resets every counter that record 90 reads, plus reg.
        Me.QtRegistros50 = 0
        Me.QtRegistros53 = 0
        Me.QtRegistros54 = 0
        Me.QtRegistros60M = 0
        Me.QtRegistros60A = 0
        Me.QtRegistros60D = 0
        Me.QtRegistros60I = 0
        Me.QtRegistros60R = 0
        Me.QtRegistros61 = 0
        Me.QtRegistros61R = 0
        Me.QtRegistros88 = 0
        Me.QtRegistros74 = 0
        Me.QtRegistros75 = 0
        Me.QtRegistros70 = 0
        Me.QtRegistros71 = 0
        Me.reg = 0

    End Sub

#End Region

#Region "CONSTRUTORES"
    ''' <summary>
    ''' Always throws, since a module must be given so that the connection can be built.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub
    '     INTERNAMENTE USADO
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados. Cases do not fall through in VB, so
        ' Valor_NFe, Valor_NFe_5_0, Valor_CTe_5_0 and any unlisted module leave _BDados as
        ' Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.FrenteLoja
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FrenteLoja, "")
            Case Comum.Enumerador.ModuloSistema.BackOffice

                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackOffice, "")
            Case Comum.Enumerador.ModuloSistema.RegraNegocio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RegraNegocio, "")
            Case Comum.Enumerador.ModuloSistema.WebService
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebService, "")
            Case Comum.Enumerador.ModuloSistema.Web
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Web, "")
            Case Comum.Enumerador.ModuloSistema.FinMais
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinMais, "")
            Case Comum.Enumerador.ModuloSistema.FinancasPessoal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinancasPessoal, "")
            Case Comum.Enumerador.ModuloSistema.Valor_NFe
            Case Comum.Enumerador.ModuloSistema.Valor_NFe_5_0
            Case Comum.Enumerador.ModuloSistema.Valor_CTe_5_0
            Case Comum.Enumerador.ModuloSistema.ValorCampo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCampo, "")
            Case Comum.Enumerador.ModuloSistema.ValorCampoMobile
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCampoMobile, "")
            Case Comum.Enumerador.ModuloSistema.ValorCampoMobileTemp
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCampoMobileTemp, "")
            Case Comum.Enumerador.ModuloSistema.ValorCampoDoador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCampoDoador, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one. ExportaSintegra calls
    ''' FecharConexao on it in its Finally.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Private _usuarioVO As Comum.UsuarioVO


#End Region

#Region "EVENTOS"

    Public Event AndamentoSintegra As AndamentoSintegraEventHandler

#End Region

End Class
