' Reads receipt and card-sale rows from the database into objects, then builds an XML batch of one
' day's card sales, sends it to a web service and checks the reply. ConsultarVendaCartao produces
' the sale list that EnviarVendaCartaoParaConciflex writes to VendaConciflex.xml. LerArquivoXml
' reads that file back, EnviarXmlSoap posts the text and saves the reply as Retorno.xml, and
' validarXmlDeRetorno loads that reply and throws on a rejection. The steps meet only through two
' fixed files under CAMIMHO_ARQUIVOS_COMUNS, so each file must be written and closed before the
' next step reads it, and a second concurrent send would overwrite both. The database methods
' share the class's BDados connection, opening it at the start and closing it in Finally.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Constante
Imports BriviLio.Valor.Comum.VO
Imports System.IO
Imports System.Xml
Imports FirebirdSql.Data.FirebirdClient


Imports BriviLio.Valor.Controlador
Imports BriviLio.Valor.Comum.Enum
Imports System.Transactions
Imports Newtonsoft.Json
Imports BriviLio.ValorCTe
Imports BriviLio.ValorNFe
Imports System.Drawing
Imports System.Drawing.Imaging
Imports PdfiumViewer
Imports System.Text
Imports System.ServiceModel

Partial Public Class NotaSaidaBP


    ''' <summary>
    ''' Matches the pair passed when progress is raised while sales are written: how many sales have
    ''' been handled so far, and the total in the list.
    ''' </summary>
    Public Delegate Sub AndamentoEventHandler(ByVal QtRegistroFeito As Integer, ByVal QtRegistroTotal As Integer)


    ''' <summary>
    ''' Takes no arguments, so a handler learns only that the signal fired, with no count or
    ''' payload.
    ''' </summary>
    Public Delegate Sub IcProcessandoEventHandler()

    Public Delegate Sub ProcessandoNotaDeSaidaEventHandler()


#Region " _obter "
    ''' <summary>
    ''' Loads one receipt by its four-part key. Every key part must be non-zero. Returns Nothing
    ''' when no row matches, and only the first row is read.
    ''' </summary>
    Friend Function _obterRecebimentoNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer, ByVal NoRecebimento As Integer) As RecebimentoNotaSaidaBO


        ' The four checks run in order and the first zero part decides the message, so a call with
        ' every part zero reports CdPessoaUsuaria. They run before the Try, so no connection has
        ' been opened and the Finally below does not run on these throws.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código CdTipoNF para pesquisa")
        End If

        If NoNota = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código NoNota para pesquisa")
        End If

        If NoRecebimento = 0 Then
            Throw New Exception("Erro na consulta da RecebimentoNotaSaida, não foi informado o código NoRecebimento para pesquisa")
        End If

        ' The factory supplies the data-access object. It returns an open reader rather than a
        ' loaded object, which is why the mapping happens here.
        Dim DAL As IRecebimentoNotaSaidaDAL = FabricaDeDados.FabricarRecebimentoNotaSaidaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim RecebimentoNotaSaida As RecebimentoNotaSaidaBO = Nothing

        Try


            ' The connection is opened before the permission check, so the Finally closes it on
            ' that path too.
            BDados.AbrirConexao()

            ' The permission failure is an ErroGenericoException, unlike the plain Exceptions of
            ' the key checks above, so a caller can tell a denied query from a bad argument by the
            ' type.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader depends on the connection in BDados, so every column must be read before
            ' the Finally closes that connection.
            dr = DAL._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoNota, NoRecebimento)



            ' Read is called once: a second matching row is ignored, and with no row
            ' RecebimentoNotaSaida stays Nothing and that is what the method returns.
            If dr.Read Then
                ' The object is built with the same BDados instance the reader uses.
                RecebimentoNotaSaida = New RecebimentoNotaSaidaBO(BDados)

                With RecebimentoNotaSaida
                    ' Null columns become 0, String.Empty or Nothing. For a Date that is
                    ' Date.MinValue and for a Boolean False, so a null flag cannot be told apart
                    ' from a stored False.
                    If dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        ' CType to Integer throws InvalidCastException if the column holds a value
                        ' that cannot convert. The same applies to each CType to Integer, Byte and
                        ' Decimal below.
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If
                    If dr("Cd_TipoNF") Is System.DBNull.Value Then
                        .CdTipoNF = 0
                    Else
                        ' The Byte conversion throws OverflowException if the stored value is
                        ' outside 0 to 255.
                        .CdTipoNF = CType(dr("Cd_TipoNF"), Byte)
                    End If
                    If dr("No_Nota") Is System.DBNull.Value Then
                        .NoNota = 0
                    Else
                        .NoNota = CType(dr("No_Nota"), Integer)
                    End If
                    If dr("Cd_AgenciaRec") Is System.DBNull.Value Then
                        .CdAgenciaRec = 0
                    Else
                        .CdAgenciaRec = CType(dr("Cd_AgenciaRec"), Integer)
                    End If
                    If dr("Cd_BancoRec") Is System.DBNull.Value Then
                        .CdBancoRec = 0
                    Else
                        .CdBancoRec = CType(dr("Cd_BancoRec"), Integer)
                    End If
                    If dr("Cd_Caixa") Is System.DBNull.Value Then
                        .CdCaixa = 0
                    Else
                        .CdCaixa = CType(dr("Cd_Caixa"), Integer)
                    End If
                    ' The two CgcCpf columns stay strings, so any leading zeros in the stored text
                    ' are kept.
                    If dr("Cd_CgcCpf0") Is System.DBNull.Value Then
                        .CdCgcCpf0 = String.Empty
                    Else
                        .CdCgcCpf0 = CType(dr("Cd_CgcCpf0"), String)
                    End If
                    If dr("Cd_CgcCpf1") Is System.DBNull.Value Then
                        .CdCgcCpf1 = String.Empty
                    Else
                        .CdCgcCpf1 = CType(dr("Cd_CgcCpf1"), String)
                    End If
                    If dr("Cd_Cmc7Rec") Is System.DBNull.Value Then
                        .CdCmc7Rec = String.Empty
                    Else
                        .CdCmc7Rec = CType(dr("Cd_Cmc7Rec"), String)
                    End If
                    If dr("Cd_ContaAReceber") Is System.DBNull.Value Then
                        .CdContaAReceber = 0
                    Else
                        .CdContaAReceber = CType(dr("Cd_ContaAReceber"), Integer)
                    End If
                    If dr("Cd_ContaRec") Is System.DBNull.Value Then
                        .CdContaRec = String.Empty
                    Else
                        .CdContaRec = CType(dr("Cd_ContaRec"), String)
                    End If
                    If dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then
                        .CdPessoaUsuaria = 0
                    Else
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    End If
                    If dr("Cd_SequencialCartaFrete") Is System.DBNull.Value Then
                        .CdSequencialCartaFrete = 0
                    Else
                        .CdSequencialCartaFrete = CType(dr("Cd_SequencialCartaFrete"), Integer)
                    End If
                    If dr("Cd_Tipo0") Is System.DBNull.Value Then
                        .CdTipo0 = 0
                    Else
                        .CdTipo0 = CType(dr("Cd_Tipo0"), Integer)
                    End If

                    If dr("Cd_Tipo1") Is System.DBNull.Value Then
                        .CdTipo1 = 0
                    Else
                        .CdTipo1 = CType(dr("Cd_Tipo1"), Integer)
                    End If

                    If dr("Cd_TipoRecebimento") Is System.DBNull.Value Then
                        .CdTipoRecebimento = 0
                    Else
                        .CdTipoRecebimento = CType(dr("Cd_TipoRecebimento"), Integer)
                    End If
                    If dr("Dt_Lancamento") Is System.DBNull.Value Then
                        ' A null date is left as Nothing, which a caller has to test for instead
                        ' of comparing with a real date.
                        .DtLancamento = Nothing
                    Else
                        .DtLancamento = CType(dr("Dt_Lancamento"), Date)
                    End If
                    If dr("Dt_Recebimento") Is System.DBNull.Value Then
                        .DtRecebimento = Nothing
                    Else
                        .DtRecebimento = CType(dr("Dt_Recebimento"), Date)
                    End If
                    If dr("Ic_AjusteTipoRecebimento") Is System.DBNull.Value Then
                        .IcAjusteTipoRecebimento = Nothing
                    Else
                        .IcAjusteTipoRecebimento = CType(dr("Ic_AjusteTipoRecebimento"), Boolean)
                    End If
                    If dr("Ic_Depositado") Is System.DBNull.Value Then
                        .IcDepositado = Nothing
                    Else
                        .IcDepositado = CType(dr("Ic_Depositado"), Boolean)
                    End If
                    If dr("Ic_Recebido") Is System.DBNull.Value Then
                        .IcRecebido = Nothing
                    Else
                        .IcRecebido = CType(dr("Ic_Recebido"), Boolean)
                    End If
                    If dr("Ic_Suprimento") Is System.DBNull.Value Then
                        .IcSuprimento = Nothing
                    Else
                        .IcSuprimento = CType(dr("Ic_Suprimento"), Boolean)
                    End If
                    If dr("Nm_IdDocumentoRec") Is System.DBNull.Value Then
                        .NmIdDocumentoRec = String.Empty
                    Else
                        .NmIdDocumentoRec = CType(dr("Nm_IdDocumentoRec"), String)
                    End If
                    If dr("No_LancamentoCaixaGeral") Is System.DBNull.Value Then
                        .NoLancamentoCaixaGeral = 0
                    Else
                        .NoLancamentoCaixaGeral = CType(dr("No_LancamentoCaixaGeral"), Integer)
                    End If
                    If dr("No_LanCcBancaria") Is System.DBNull.Value Then
                        .NoLanCcBancaria = 0
                    Else
                        .NoLanCcBancaria = CType(dr("No_LanCcBancaria"), Integer)
                    End If
                    ' No_Recebimento is copied from the row, not from the argument, so the
                    ' returned value is the one stored for the key.
                    If dr("No_Recebimento") Is System.DBNull.Value Then
                        .NoRecebimento = 0
                    Else
                        .NoRecebimento = CType(dr("No_Recebimento"), Integer)
                    End If
                    If dr("No_Sangria") Is System.DBNull.Value Then
                        .NoSangria = 0
                    Else
                        .NoSangria = CType(dr("No_Sangria"), Integer)
                    End If
                    If dr("Qt_DiasAtraso") Is System.DBNull.Value Then
                        .QtDiasAtraso = 0
                    Else
                        .QtDiasAtraso = CType(dr("Qt_DiasAtraso"), Integer)
                    End If
                    If dr("Tp_DocDebito") Is System.DBNull.Value Then
                        .TpDocDebito = 0
                    Else
                        ' Tp_DocDebito and Tp_Operacao use the same Byte conversion as Cd_TipoNF,
                        ' so a stored value above 255 throws OverflowException here.
                        .TpDocDebito = CType(dr("Tp_DocDebito"), Byte)
                    End If
                    If dr("Tp_Operacao") Is System.DBNull.Value Then
                        .TpOperacao = 0
                    Else
                        .TpOperacao = CType(dr("Tp_Operacao"), Byte)
                    End If
                    If dr("Tx_MoraRec") Is System.DBNull.Value Then
                        .TxMoraRec = 0
                    Else
                        ' The rate and the money columns are read as Decimal, so no binary
                        ' floating-point rounding enters these values.
                        .TxMoraRec = CType(dr("Tx_MoraRec"), Decimal)
                    End If
                    If dr("Vl_Amortizacao") Is System.DBNull.Value Then
                        .VlAmortizacao = 0
                    Else
                        .VlAmortizacao = CType(dr("Vl_Amortizacao"), Decimal)
                    End If
                    If dr("Vl_JurosRec") Is System.DBNull.Value Then
                        .VlJurosRec = 0
                    Else
                        .VlJurosRec = CType(dr("Vl_JurosRec"), Decimal)
                    End If
                    If dr("Vl_Recebimento") Is System.DBNull.Value Then
                        .VlRecebimento = 0
                    Else
                        .VlRecebimento = CType(dr("Vl_Recebimento"), Decimal)
                    End If
                    If dr("Cd_Funcionario") Is System.DBNull.Value Then
                        .CdFuncionario = 0
                    Else
                        ' No CType here: the value is converted late-bound to the property type,
                        ' which needs Option Strict Off.
                        .CdFuncionario = dr("Cd_Funcionario")
                    End If
                    If dr("Nm_Funcionario") Is System.DBNull.Value Then
                        .NmFuncionario = String.Empty
                    Else
                        .NmFuncionario = dr("Nm_Funcionario")
                    End If
                    If dr("OrigemRecebimento") Is System.DBNull.Value Then
                        .OrigemRecebimento = String.Empty
                    Else
                        .OrigemRecebimento = dr("OrigemRecebimento")
                    End If
                    If dr("Nm_TipoRecebimento") Is System.DBNull.Value Then
                        .NmTipoRecebimento = String.Empty
                    Else
                        .NmTipoRecebimento = dr("Nm_TipoRecebimento")
                    End If
                    If dr("Ds_Abertura") Is System.DBNull.Value Then
                        .DsAbertura = String.Empty
                    Else
                        .DsAbertura = dr("Ds_Abertura")
                    End If
                    If dr("No_Sequencial") Is System.DBNull.Value Then
                        .NoSequencial = String.Empty
                    Else
                        .NoSequencial = dr("No_Sequencial")
                    End If
                    If dr("Ds_Autorizacao") Is System.DBNull.Value Then
                        .DsAutorizacao = String.Empty
                    Else
                        .DsAutorizacao = dr("Ds_Autorizacao")
                    End If
                    If dr("Cd_BandeiraCartao") Is System.DBNull.Value Then
                        .CdBandeiraCartao = 0
                    Else
                        ' The card fields from here on use the same late-bound assignment as
                        ' Cd_Funcionario: the property type decides the conversion, and a value
                        ' that does not fit fails when it is assigned.
                        .CdBandeiraCartao = dr("Cd_BandeiraCartao")
                    End If
                    If dr("Qt_Parcelas") Is System.DBNull.Value Then
                        .QtParcelas = 0
                    Else
                        .QtParcelas = dr("Qt_Parcelas")
                    End If
                    If dr("Qt_PrazoRecebimento") Is System.DBNull.Value Then
                        .QtPrazoRecebimento = 0
                    Else
                        .QtPrazoRecebimento = dr("Qt_PrazoRecebimento")
                    End If

                    If dr("Cd_CaixaOrigem") Is System.DBNull.Value Then
                        .CdCaixaOrigem = 0
                    Else
                        .CdCaixaOrigem = dr("Cd_CaixaOrigem")
                    End If


                    If dr("Vl_Tarifa") Is System.DBNull.Value Then
                        .VlTarifa = 0
                    Else
                        .VlTarifa = dr("Vl_Tarifa")
                    End If


                    If dr("No_Transacao") Is System.DBNull.Value Then
                        .NoTransacao = 0
                    Else
                        .NoTransacao = dr("No_Transacao")
                    End If

                    If dr("No_TipoBandeiraCartao") Is System.DBNull.Value Then
                        .NoTipoBandeiraCartao = 0
                    Else
                        .NoTipoBandeiraCartao = dr("No_TipoBandeiraCartao")
                    End If


                End With
            End If


        Catch ex As Exception
            ' The exception is rethrown unchanged in type and message. The Finally still runs
            ' before it reaches the caller.
            Throw ex
        Finally
            ' The Finally runs on success and on any exception raised inside the Try. The
            ' connection is closed first and the reader after it. The Nothing test covers failures
            ' before _obter returned a reader.
            BDados.FecharConexao()

            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' The object comes back with its fields filled, or Nothing when the key matched no row.
        Return RecebimentoNotaSaida

    End Function

#End Region

    ''' <summary>
    ''' Lists the card sales of one emission date for the company. Returns an empty list when none
    ''' match. Null columns take defaults as in _obterRecebimentoNotaSaida.
    ''' </summary>
    Public Function ConsultarVendaCartao(ByRef CdPessoaUsuaria As Integer, ByVal DtEmissao As DateTime) As List(Of VendaConciflexVO)

        ' FabricarNotaSaidaDAL is called without parentheses, which VB allows for a call that
        ' takes no arguments.
        Dim DAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL
        Dim dr As Common.DbDataReader = Nothing

        ' The list is created before the Try, so a day with no card sales returns an empty list,
        ' never Nothing.
        Dim ListaVendaConciflex As New List(Of VendaConciflexVO)


        Try

            BDados.AbrirConexao()

            dr = DAL._consultarVendaCartao(BDados, CdPessoaUsuaria, DtEmissao)

            ' Each row gets a fresh VendaConciflexVO, so no field carries over from the previous
            ' row.
            While dr.Read

                Dim vendaConciflexVO As New VendaConciflexVO

                With vendaConciflexVO

                    ' Null text columns become String.Empty. The sending method tests exactly that
                    ' value when it decides to abort on Produto and when it substitutes the
                    ' position for CodigoAutorizacao and NSU.
                    If dr("Produto") Is System.DBNull.Value Then
                        .Produto = String.Empty
                    Else
                        .Produto = CType(dr("Produto"), String)
                    End If

                    If dr("DescricaoTipoProduto") Is System.DBNull.Value Then
                        .DescricaoTipoProduto = String.Empty
                    Else
                        .DescricaoTipoProduto = CType(dr("DescricaoTipoProduto"), String)
                    End If

                    If dr("CodigoAutorizacao") Is System.DBNull.Value Then
                        .CodigoAutorizacao = String.Empty
                    Else
                        .CodigoAutorizacao = CType(dr("CodigoAutorizacao"), String)
                    End If

                    If dr("IdentificadorPagamento") Is System.DBNull.Value Then
                        .IdentificadorPagamento = String.Empty
                    Else
                        .IdentificadorPagamento = CType(dr("IdentificadorPagamento"), String)
                    End If

                    If dr("DataVenda") Is System.DBNull.Value Then
                        .DataVenda = Nothing
                    Else
                        .DataVenda = CType(dr("DataVenda"), Date)
                    End If

                    ' A null due date left as Nothing is what later makes the sending method write
                    ' an empty DataVencimento element.
                    If dr("DataVencimento") Is System.DBNull.Value Then
                        .DataVencimento = Nothing
                    Else
                        .DataVencimento = CType(dr("DataVencimento"), Date)
                    End If

                    If dr("ValorVendaParcela") Is System.DBNull.Value Then
                        .ValorVendaParcela = 0
                    Else
                        .ValorVendaParcela = CType(dr("ValorVendaParcela"), Decimal)
                    End If

                    If dr("ValorLiquidoParcela") Is System.DBNull.Value Then
                        .ValorLiquidoParcela = 0
                    Else
                        .ValorLiquidoParcela = CType(dr("ValorLiquidoParcela"), Decimal)
                    End If

                    If dr("TotalVenda") Is System.DBNull.Value Then
                        .TotalVenda = 0
                    Else
                        .TotalVenda = CType(dr("TotalVenda"), Decimal)
                    End If

                    If dr("Taxa") Is System.DBNull.Value Then
                        .Taxa = 0
                    Else
                        .Taxa = CType(dr("Taxa"), Decimal)
                    End If

                    ' Parcela and TotalDeParcelas are read as whole numbers, so the installment
                    ' position and count are sent without a decimal part.
                    If dr("Parcela") Is System.DBNull.Value Then
                        .Parcela = 0
                    Else
                        .Parcela = CType(dr("Parcela"), Integer)
                    End If

                    If dr("TotalDeParcelas") Is System.DBNull.Value Then
                        .TotalDeParcelas = 0
                    Else
                        .TotalDeParcelas = CType(dr("TotalDeParcelas"), Integer)
                    End If

                    If dr("NSU") Is System.DBNull.Value Then
                        .NSU = String.Empty
                    Else
                        .NSU = CType(dr("NSU"), String)
                    End If

                    If dr("TID") Is System.DBNull.Value Then
                        .TID = String.Empty
                    Else
                        .TID = CType(dr("TID"), String)
                    End If

                    If dr("Terminal") Is System.DBNull.Value Then
                        .Terminal = String.Empty
                    Else
                        .Terminal = CType(dr("Terminal"), String)
                    End If


                    ' MeioCaptura gets String.Empty on null, and the sending method writes it
                    ' without a substitute.
                    If dr("MeioCaptura") Is System.DBNull.Value Then
                        .MeioCaptura = String.Empty
                    Else
                        .MeioCaptura = CType(dr("MeioCaptura"), String)
                    End If

                    If dr("DsMeioCaptura") Is System.DBNull.Value Then
                        .DsMeioCaptura = String.Empty
                    Else
                        .DsMeioCaptura = CType(dr("DsMeioCaptura"), String)
                    End If


                    If dr("Operadora") Is System.DBNull.Value Then
                        .Operadora = String.Empty
                    Else
                        .Operadora = CType(dr("Operadora"), String)
                    End If

                    If dr("Modalidade") Is System.DBNull.Value Then
                        .Modalidade = String.Empty
                    Else
                        .Modalidade = CType(dr("Modalidade"), String)
                    End If

                End With

                ' Rows are added in reader order, so the XML records and the position numbers used
                ' for missing codes follow the order the query returns.
                ListaVendaConciflex.Add(vendaConciflexVO)

            End While


        Catch ex As Exception
            ' The Finally below closes the connection and then the reader, on success and on
            ' failure.
            Throw ex
        Finally
            BDados.FecharConexao()

            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        ' Returns the full list once the reader is exhausted.
        Return ListaVendaConciflex

    End Function

    ''' <summary>
    ''' Writes the sales to VendaConciflex.xml, sends the file and checks the reply. Throws when the
    ''' company has no ParametroConciliadoraCartao row, when a sale has no Produto, or when the
    ''' service reports invalid XML.
    ''' </summary>
    Public Function EnviarVendaCartaoParaConciflex(ByRef CdPessoaUsuaria As Integer, ByRef DtEmissao As Date, ByVal ListVendaConciflexVO As List(Of VendaConciflexVO)) As Boolean


        ' The parameters are fetched before the Try, so an exception from Obter skips the Finally
        ' below. A missing row comes back as Nothing and is rejected inside the Try.
        Dim ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO = _parametroConciliadoraCartaoBP.Obter(CdPessoaUsuaria)

        Try

            ' NovaCont starts at 0 and is incremented before use, so the first sale is number 1
            ' and the last equals the list count.
            Dim NovaCont As Integer

            If ParametroConciliadoraCartaoBO Is Nothing Then
                Throw New Exception("Não existe registro na tabela ParametroConciliadoraCartao para EmpresaUsuaria : " & CdPessoaUsuaria.ToString)
            End If

            ' The folder is created on first use. The XML file inside it is overwritten on every
            ' call, because XmlTextWriter creates the file anew.
            If Not My.Computer.FileSystem.DirectoryExists(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex") Then
                My.Computer.FileSystem.CreateDirectory(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex")
            End If

            ' cria arquivo XML
            Dim writer As New XmlTextWriter(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex\VendaConciflex.xml", System.Text.Encoding.UTF8)
            ' True writes standalone="yes" in the XML declaration.
            writer.WriteStartDocument(True)
            ' Indented output with two spaces per level. The service reads the text as produced
            ' here.
            writer.Formatting = System.Xml.Formatting.Indented
            writer.Indentation = 2

            ' The root registros holds one cabecalho header followed by one registro element per
            ' sale, all as siblings.
            writer.WriteStartElement("registros")
            writer.WriteStartElement("cabecalho")

            writer.WriteStartElement("Empresa")
            ' The company name sent in the header is the same value later passed to the service as
            ' the login, so the file and the credentials name the same company.
            writer.WriteString(ParametroConciliadoraCartaoBO.DsEmpresaNaConciliadora)
            writer.WriteEndElement()

            writer.WriteStartElement("DataInicial")
            ' ShortDate follows the current culture. DataInicial and DataFinal take the same date,
            ' so the file always covers exactly one day.
            writer.WriteString(FormatDateTime(DtEmissao, DateFormat.ShortDate))
            writer.WriteEndElement()

            writer.WriteStartElement("DataFinal")
            writer.WriteString(FormatDateTime(DtEmissao, DateFormat.ShortDate))
            writer.WriteEndElement()

            ' The format version is the fixed text 3, whatever the data.
            writer.WriteStartElement("Versao")
            writer.WriteString("3")
            writer.WriteEndElement()

            ' This closes cabecalho before the first registro starts, so sales are never nested
            ' inside the header.
            writer.WriteEndElement()

            ' With an empty list no progress is raised, and a file holding only the header is
            ' still written and sent.
            For Each vendaConciflexVO As VendaConciflexVO In ListVendaConciflexVO
                NovaCont = NovaCont + 1
                ' Progress is raised only at a few checkpoints: the first sale, the position
                ' nearest one third, one half, 1/1.5, 1/1.3 and 1/1.1 of the count, and the last
                ' sale. With 10 sales that is 1, 3, 5, 7, 8, 9 and 10. Math.Round on a Double
                ' rounds halves to even, so with 9 sales the half point is 4, not 5.
                If Not (NovaCont <> 1 AndAlso Math.Round(ListVendaConciflexVO.Count / 3) <> NovaCont AndAlso Math.Round(ListVendaConciflexVO.Count / 2) <> NovaCont _
                    AndAlso Math.Round(ListVendaConciflexVO.Count / 1.5) <> NovaCont AndAlso Math.Round(ListVendaConciflexVO.Count / 1.3) <> NovaCont _
                    AndAlso Math.Round(ListVendaConciflexVO.Count / 1.1) <> NovaCont) OrElse ListVendaConciflexVO.Count = NovaCont Then
                    ' The event is raised synchronously, so handler time adds to the time spent
                    ' writing the file.
                    RaiseEvent Andamento(NovaCont, ListVendaConciflexVO.Count)
                End If
                writer.WriteStartElement("registro")

                writer.WriteStartElement("Produto")
                ' One sale without Produto aborts the whole batch before anything is sent. The
                ' message names No_BandeiraNaConciliadoraCartao as the source of this value.
                If vendaConciflexVO.Produto = String.Empty Then
                    ' The writer is closed before the throw so the file handle is released. What
                    ' was written up to this sale stays in VendaConciflex.xml, and nothing is
                    ' sent.
                    writer.Close()
                    Throw New Exception("A Bandeira Cartao :" & vendaConciflexVO.DescricaoTipoProduto & " ,está sem o valor no registro 'No_BandeiraNaConciliadoraCartao'")
                Else
                    writer.WriteString(vendaConciflexVO.Produto.ToString)
                End If
                writer.WriteEndElement()

                writer.WriteStartElement("CodigoAutorizacao")
                ' Worked example: if the third sale has no authorization code, its
                ' CodigoAutorizacao element holds 3.
                If vendaConciflexVO.CodigoAutorizacao = String.Empty Then
                    ' Without an authorization code the sale's 1-based position in the list is
                    ' written instead, so the element is never empty.
                    writer.WriteString(NovaCont.ToString)
                Else
                    writer.WriteString(vendaConciflexVO.CodigoAutorizacao.ToString)
                End If

                writer.WriteEndElement()

                writer.WriteStartElement("DataVenda")
                ' DataVenda has no empty check, so a sale read with a null DataVenda is written as
                ' the formatted default date.
                writer.WriteString(FormatDateTime(vendaConciflexVO.DataVenda, DateFormat.ShortDate))
                writer.WriteEndElement()

                writer.WriteStartElement("DataVencimento")
                ' With no due date an empty DataVencimento element is still written.
                If vendaConciflexVO.DataVencimento = Nothing Then
                Else
                    writer.WriteString(FormatDateTime(vendaConciflexVO.DataVencimento, DateFormat.ShortDate))
                End If
                writer.WriteEndElement()

                writer.WriteStartElement("ValorVendaParcela")
                ' ToString follows the current culture, so a comma decimal separator is swapped
                ' for a dot. Under a comma culture 1234.567 rounds to 1234.57, prints as "1234,57"
                ' and is sent as "1234.57". Math.Round on a Decimal rounds halves to even.
                writer.WriteString(Math.Round(vendaConciflexVO.ValorVendaParcela, 2).ToString.Replace(",", "."))
                writer.WriteEndElement()

                writer.WriteStartElement("ValorLiquidoParcela")
                ' The net and total values go through the same round-then-replace step as
                ' ValorVendaParcela, so the service always sees a dot as the decimal separator.
                writer.WriteString(Math.Round(vendaConciflexVO.ValorLiquidoParcela, 2).ToString.Replace(",", "."))
                writer.WriteEndElement()

                writer.WriteStartElement("TotalVenda")
                writer.WriteString(Math.Round(vendaConciflexVO.TotalVenda, 2).ToString.Replace(",", "."))
                writer.WriteEndElement()

                writer.WriteStartElement("Parcela")
                ' Parcela is written by plain ToString, with no rounding or separator change.
                writer.WriteString(vendaConciflexVO.Parcela.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("TotalDeParcelas")
                writer.WriteString(Math.Round(vendaConciflexVO.TotalDeParcelas, 2).ToString.Replace(",", "."))
                writer.WriteEndElement()

                writer.WriteStartElement("NSU")
                ' Same rule as CodigoAutorizacao: an empty NSU is replaced by the sale's position
                ' in the list.
                If vendaConciflexVO.NSU = String.Empty Then
                    ' Worked example: a fifth sale with no NSU is sent with NSU 5. If it also
                    ' lacks an authorization code, both elements hold 5.
                    writer.WriteString(NovaCont.ToString)
                Else
                    writer.WriteString(vendaConciflexVO.NSU.ToString)
                End If

                writer.WriteEndElement()

                ' Only these columns are sent. DescricaoTipoProduto, IdentificadorPagamento, Taxa,
                ' TID, Terminal, DsMeioCaptura, Operadora and Modalidade are read but not written.
                writer.WriteStartElement("MeioCaptura")
                ' Unlike NSU, an empty MeioCaptura is written as is, giving an empty element
                ' instead of a substitute.
                writer.WriteString(vendaConciflexVO.MeioCaptura.ToString)
                writer.WriteEndElement()

                ' Closes the registro of the current sale, so the next sale starts a sibling
                ' element.
                writer.WriteEndElement()


            Next

            ' WriteEndDocument closes every element still open, here the registros root.
            writer.WriteEndDocument()
            ' Close flushes the buffered output to disk. It must happen before LerArquivoXml reads
            ' the file, or the text read back could be incomplete.
            writer.Close()

            ' The service receives the text read back from disk.
            Dim ss As String = LerArquivoXml()
            ' The result is not checked here. A rejected reply surfaces only as the exception from
            ' validarXmlDeRetorno, so this method either returns True or throws.
            EnviarXmlSoap(ParametroConciliadoraCartaoBO, ss)

        Catch ex As Exception
            ' Any exception, including the one for a missing Produto and the one from
            ' validarXmlDeRetorno, reaches the caller with its original message.
            Throw ex
        Finally
            ' This Finally only closes the shared connection.
            BDados.FecharConexao()
        End Try

        ' Reached only when every step above completed without an exception.
        Return True

    End Function

    ''' <summary>
    ''' Sends the body with the company name and password from ParametroConciliadoraCartaoBO, saves
    ''' the reply and validates it. Returns True or throws.
    ''' </summary>
    Private Function EnviarXmlSoap(ParametroConciliadoraCartaoBO As ParametroConciliadoraCartaoBO, body As String) As Boolean

        ' A new service client is created for each send, and nothing outlives this method.
        Dim cliente As New WSCACliente.WSCAClienteClient

        Dim xmlResposta As String
        Try
            ' The company name and password from the parameters are sent with the XML body in a
            ' single call.
            xmlResposta = cliente.XmlVendaCliente(ParametroConciliadoraCartaoBO.DsEmpresaNaConciliadora,
                                                    ParametroConciliadoraCartaoBO.DsSenhaNaConciliadora, body)
            ' Close ends the channel in an orderly way once the reply has arrived.
            cliente.Close()
        Catch
            ' On any failure the channel is aborted instead of closed, because a faulted WCF
            ' channel cannot be closed in an orderly way. Throw then rethrows the original
            ' exception with its stack intact.
            cliente.Abort()
            Throw
        End Try

        ' The reply is saved before it is checked, so Retorno.xml stays on disk for the error
        ' message to point to. Each call overwrites it.
        Texto.GravaLinhaArquivoTexto(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex\Retorno.xml", xmlResposta)

        ' The result comes from reading the saved file, not from xmlResposta in memory, so the
        ' check depends on the write above having finished.
        Return validarXmlDeRetorno()

    End Function

    ''' <summary>
    ''' Returns the whole batch file as a single string for the service body.
    ''' </summary>
    Private Function LerArquivoXml() As String

        ' StreamReader detects the UTF-8 byte order mark the writer puts at the start, so accented
        ' names come back as they were written.
        Dim Sr As New System.IO.StreamReader(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex\VendaConciflex.xml")
        Dim iStr As String = String.Empty

        ' The file is returned as written. Decimal separators were already set to dots when the
        ' values were written.
        iStr = Sr.ReadToEnd
        Sr.Dispose()
        Sr.Close()

        Return iStr

    End Function

    ''' <summary>
    ''' Loads Retorno.xml from disk and throws if any MensagemRetorno reports invalid XML. Otherwise
    ''' it returns True.
    ''' </summary>
    Private Function validarXmlDeRetorno() As Boolean

        Dim xmlRetorno As New XmlDocument
        ' The list is obtained before Load, but it is walked only when the For Each runs, so it
        ' sees the elements loaded from the file.
        Dim node As XmlNodeList = xmlRetorno.GetElementsByTagName("MensagemRetorno")

        Dim emitente As XmlNode

        ' With no resolver, Load does not fetch external DTDs or entities referenced by the reply.
        xmlRetorno.XmlResolver = Nothing
        ' Load throws XmlException if the saved reply is not well-formed, and that exception
        ' reaches the caller of the send.
        xmlRetorno.Load(CAMIMHO_ARQUIVOS_COMUNS & "\VendaConciflex\Retorno.xml")

        ' Each MensagemRetorno element anywhere in the reply is checked, and the first one whose
        ' Mensagem child holds the rejection text stops the loop by throwing. A MensagemRetorno
        ' without a Mensagem child makes the InnerText access throw NullReferenceException. The
        ' comparison is ordinal, so case or accent differences do not count as a rejection.
        For Each emitente In node

            ' Only the exact text "XML inválido" rejects the reply. Any other message, or a reply
            ' without MensagemRetorno, returns True.
            If emitente("Mensagem").InnerText = "XML inválido" Then

                ' The message points to the saved reply, which stays on disk until the next send
                ' replaces it.
                Throw New Exception("Erro no XML verifique o log no caminho " & CAMIMHO_ARQUIVOS_COMUNS.ToString & "\VendaConciflex\Retorno.xml")

            End If

        Next

        ' Reached when no MensagemRetorno carried the rejection text, including a reply with no
        ' such element at all.
        Return True

    End Function

End Class
