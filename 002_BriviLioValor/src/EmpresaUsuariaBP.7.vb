' Produces fixed-width text lines for a fiscal export file, each starting with a two-digit record
' type (10, 11, several 88 variants and the closing 90). It also answers closing-date and PAF-ECF
' questions by passing them to the IEmpresaUsuariaDAL from FabricaDeDados, using the shared BDados
' connection. Every record builder reads the company's PessoaBO again through
' Contexto.EmpresaUsuariaBO._obterPessoa(False) and fails if it is Nothing, so all records built
' in one context describe the same company. Most text fields are padded and then cut with
' Substring to an exact width, while numbers are scaled to integers and zero-filled on the left.
' Each builder returns one line, and the type 90 counts are supplied by its caller.
Imports BriviLio.Valor.DFe
Imports FirebirdSql.Data.FirebirdClient
Imports System.Xml.Schema
Imports System.IO.Ports
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.NotaFiscalVenda
Imports System.Transactions
Imports DFe.Classes.Flags
Imports DFe.Utils
Imports BriviLio.Valor.ValorCTe
Imports NReco.PdfGenerator
Imports BriviLio.Valor.DANFSe.RJ

Partial Public Class EmpresaUsuariaBP

    ''' <summary>
    ''' Callback signature for progress reporting, carrying the records done so far and the total
    ''' record count.
    ''' </summary>
    Public Delegate Sub AndamentoDaExportacaoEventHandler(QtRegistroFeito As Integer, QtRegistroTotal As Integer)
    Public Delegate Sub AndamentoEmpresaUsuariaEventHandler(DsAndamento As String)
    ''' <summary>
    ''' Carries the same count pair as the export handler, plus a description text for the item
    ''' being processed.
    ''' </summary>
    Public Delegate Sub AndamentoRegistroEventHandler(QtRegistroFeito As Integer, QtRegistroTotal As Integer, DsDescricao As String)

#Region " Métodos Relacionados PAF_ECF"

    ''' <summary>
    ''' Função para verificar se é exigido ou não o PAF-ECF.
    ''' </summary>
    Friend Function _verificarSeExigidoPAFECF(ByRef CdPessoaUsuaria As Integer) _
        As Boolean
        ' For an Integer parameter, comparing with Nothing means comparing with 0, so a zero code
        ' is rejected here before any database call.
        If CdPessoaUsuaria = Nothing Then Throw New Exception _
                ("Erro na consulta da VerificarSeExigidoPAFECF, não foi informado o código para pesquisa")

        Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        ' Any result of zero or more counts as required, so only a negative value from the DAL
        ' yields False.
        If EmpresaUsuariaDAL._verificarSeExigidoPAFECF(BDados, CdPessoaUsuaria) >= 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Retorna a data final do último fechamento caixa
    ''' </summary>
    Friend Function _obterDataDoUltimoFechamento(ByRef CdPessoaUsuaria As Integer) _
        As DateTime

        ' Unlike the PAF-ECF check, no code validation happens here, so a zero code goes straight
        ' to the DAL.
        Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        Return EmpresaUsuariaDAL._obterDataDoUltimoFechamento(BDados, CdPessoaUsuaria)

    End Function
    ''' <summary>
    ''' Works like _obterDataDoUltimoFechamento but asks the DAL for the fiscal closing date
    ''' instead.
    ''' </summary>
    Friend Function _obterDataDoUltimoFechamentoFiscal(ByRef CdPessoaUsuaria As Integer) _
        As DateTime

        Dim EmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL
        Return EmpresaUsuariaDAL._obterDataDoUltimoFechamentoFiscal(BDados, CdPessoaUsuaria)

    End Function

#End Region

#Region "Metodos relacionados a FolhaPagamento"


    ''' <summary>
    ''' Builds the type 10 header: "10", company tax id, 14-char registration, 35-char name, 30-char
    ''' city, state, 10-digit phone, start and end dates, then three fixed flag digits. With no As
    ''' clause, the function returns Object holding the String.
    ''' </summary>
    Private Function _gerarRegistroTipo10(ByRef CdPessoaUsuaria As Integer, DtInicio As DateTime, DtFinal As DateTime)

        Try
            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            Dim Result As String
            Result = "10"
            ' The tax id is appended without padding, so its length sets the offset of every later
            ' field in the line.
            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdCgcCpf)
            ' Padding before Substring keeps Substring from throwing on short text. For example,
            ' "12345" becomes "12345" plus 9 spaces, while a 20-char value keeps only its first
            ' 14.
            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdIEstRg).PadRight(14, " "c).Substring(0, 14)
            ' String comparison with Nothing treats Nothing and "" alike, so an empty name also
            ' raises the error below instead of producing a blank field.
            If PessoaBO.NmPessoa <> Nothing Then
                Result &= Texto.RemoveAcentos(PessoaBO.NmPessoa.Trim.PadRight(35, " "c)). _
                    Substring(0, 35)
            Else
                Throw New Exception(
                    String _
                        .Format _
                        ("O Nome da empresa de código : {0} está em branco", PessoaBO.CdPessoa.ToString))
            End If

            If PessoaBO.NmCidade <> Nothing Then
                Result &= Texto.RemoveAcentos(PessoaBO.NmCidade.Trim.PadRight(30, " "c)). _
                    Substring(0, 30)
            Else
                Throw New Exception(
                    String _
                        .Format _
                        ("O Nome do município da empresa de código : {0} está em branco", PessoaBO.CdPessoa.ToString))
            End If
            If PessoaBO.DsSiglaUF <> Nothing Then
                Result &= PessoaBO.DsSiglaUF
            Else
                Throw New Exception(
                    String _
                        .Format("O  Unidade da Federação da empresa de código : {0} está em branco",
                                PessoaBO.CdPessoa.ToString))
            End If
            ' A phone that is empty after RetirarMarcadores falls back to ten zeros. Otherwise it
            ' is zero-filled on the left, so "3312345" gives "0003312345", and a longer number
            ' keeps only its first ten characters.
            If PessoaBO.CdTelefone <> Nothing AndAlso ValidarCampo.RetirarMarcadores(PessoaBO.CdTelefone) <>
               String.Empty Then
                Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdTelefone).PadLeft(10, "0"c). _
                    Substring(0, 10)
            Else
                Result &= "0".PadLeft(10, "0"c)
            End If
            ' The date is formatted year first, then month, then day, and passed through
            ' RetirarMarcadores before being appended.
            Result &= ValidarCampo.RetirarMarcadores(Format(DtInicio, "yyyy/MM/dd"))
            Result &= ValidarCampo.RetirarMarcadores(Format(DtFinal, "yyyy/MM/dd"))
            'Finalidade do Arquivo
            Result &= "3" ' 1- Dados Iniciais, 2 - Retificador, 3 - justificado
            Result &= "3" 'Utilizar sempre “3” – Folha de Pagamento
            Result &= "1" 'Utilizar sempre “1" – Padrão CEF.

            Return Result
        Catch ex As Exception
            ' The rethrow wraps only the message, so the caller sees which record failed but not
            ' the original exception type or stack.
            Throw New Exception("Erro ao _gerar registro tipo 10 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the type 11 address line: street 34, house number 5, complement 22, district 15,
    ''' postal code 8, contact name 28 and phone 12. Unlike type 10, missing texts become blanks
    ''' instead of errors, and IsNot Nothing lets an empty string through to be padded.
    ''' </summary>
    Private Function _gerarRegistroTipo11(ByRef CdPessoaUsuaria As Integer, DtInicio As DateTime, DtFinal As DateTime)

        Try
            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            Dim Result As String = "11"
            If PessoaBO.NmLogradouro IsNot Nothing Then
                Result &= ValidarCampo.RemoveAcentos(PessoaBO.NmLogradouro).PadRight(34, " "c). _
                    Substring(0, 34)
            Else
                Result &= " ".PadRight(34, " "c).Substring(0, 34)
            End If
            ' A number longer than five digits keeps its leftmost five, so 123456 becomes "12345",
            ' while 42 becomes "00042".
            Result &= PessoaBO.NoImovel.ToString.PadLeft(5, "0"c).Substring(0, 5)
            If PessoaBO.DsComplemento IsNot Nothing Then
                Result &= ValidarCampo.RemoveAcentos(PessoaBO.DsComplemento).PadRight(22, " "c).Substring(0, 22)
            Else
                Result &= " ".PadRight(22, " "c)
            End If
            If PessoaBO.NmBairro IsNot Nothing Then
                Result &= ValidarCampo.RemoveAcentos(PessoaBO.NmBairro).PadRight(15, " "c).Substring(0, 15)
            Else
                Result &= " ".PadRight(15, " "c).Substring(0, 15)
            End If
            If ValidarCampo.RetirarMarcadores(PessoaBO.CdEp) IsNot Nothing Then
                Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdEp).PadLeft(8, "0"c).Substring(0, 8)
            Else
                ' Padding a single space on the left with zeros gives seven zeros followed by a
                ' space, "0000000 ".
                Result &= " ".PadLeft(8, "0"c).Substring(0, 8)
            End If
            ' The contact name comes from the logged-in user in Contexto, not from a field of the
            ' company record.
            If Contexto.NmUsuario IsNot Nothing Then
                Result &= ValidarCampo.RemoveAcentos(Contexto.NmUsuario).PadRight(28, " "c).Substring(0, 28)
            Else
                Result &= " ".PadRight(28, " "c).Substring(0, 28)
            End If
            ' The phone field here is 12 wide against 10 in type 10, so the same number gets two
            ' more leading zeros.
            If ValidarCampo.RetirarMarcadores(PessoaBO.CdTelefone) IsNot Nothing Then
                Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdTelefone).PadLeft(12, "0"c).Substring(0, 12)
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If
            Return Result

        Catch ex As Exception
            Throw New Exception("Erro ao _gerar registro tipo 11 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds an 88 STES line for one product's opening stock. It holds the tax id, the day before
    ''' DtInicio as the stock date, the product code in 60 chars, quantity with three implied
    ''' decimals, ICMS-ST value with two, a 12-zero field and a trailing space.
    ''' </summary>
    Private Function _gerarRegistroTipo88STES(EstoqueBO As EstoqueBO, DtInicio As DateTime)

        Try
            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            Dim Result As String = "88"

            Result &= "STES"
            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdCgcCpf)
            ' For example, a DtInicio of March 1 yields the last day of February, because AddDays
            ' handles month and year boundaries.
            Result &=
                ValidarCampo.RetirarMarcadores(Format(DtInicio.AddDays(-1), "yyyy/MM/dd")). _
                    PadLeft(8, "0"c). _
                    Substring(0, 8)
            Result &= ValidarCampo.RemoveAcentos(CStr(EstoqueBO.CdProduto)).PadRight(60, " "c). _
                Substring(0, 60)
            ' A zero quantity compares equal to Nothing and takes the else branch, which writes
            ' the same 13 zeros. For example, 2.5 units becomes 2500 and then "0000000002500".
            ' These amounts have no Substring, so a value over 13 digits widens the line.
            If EstoqueBO.QtEstoqueInicial <> Nothing Then
                Result &=
                    Math.Round(EstoqueBO.QtEstoqueInicial*1000, 0).ToString.PadLeft(13, "0"c).Replace(",", "")
            Else
                Result &= "0".PadLeft(13, "0"c)
            End If
            If EstoqueBO.VlIcmsStInicial <> Nothing Then
                ' Scaling by 100 keeps the cents, so 12.34 becomes 1234 and then "000000001234".
                Result &= Math.Round(EstoqueBO.VlIcmsStInicial*100, 0).ToString.PadLeft(12, "0"c).Replace(",", "")
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If

            Result &= "0".PadLeft(12, "0"c)
            Result &= New String(" ")

            Return Result

        Catch ex As Exception
            Throw New Exception("Erro ao _gerar registro 88 STITNF : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds an 88 STITNF line for one item of an incoming invoice. It holds model, series,
    ''' number, CFOP, tax situation, item number and delivery date, then the product, the scaled
    ''' amounts and rates, and finally the access key.
    ''' </summary>
    Private Function _gerarRegistro88STITNF(NotaEntradaBO As NotaEntradaBO)

        Try
            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            Dim Result As String = "88"

            Result &= "STITNF"
            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdCgcCpf)
            Result &= ValidarCampo.RetirarMarcadores(NotaEntradaBO.DsModeloNF).PadLeft(2, "0"c)
            Result &= ValidarCampo.RetirarMarcadores(NotaEntradaBO.DsSerie).PadRight(3, " "c)
            ' An invoice number longer than nine digits keeps only its leftmost nine.
            Result &= NotaEntradaBO.NoNota.ToString.PadLeft(9, "0"c).Substring(0, 9)
            If NotaEntradaBO.CdCfop IsNot Nothing Then
                Result &= ValidarCampo.RetirarMarcadores(NotaEntradaBO.CdCfop).PadLeft(4, "0"c).Substring(0, 4)
            Else
                ' A missing CFOP yields "000 ", three zeros and a space.
                Result &= " ".PadLeft(4, "0"c)
            End If
            Result &= NotaEntradaBO.NoSitTributaria.ToString.PadLeft(3, "0"c)
            Result &= NotaEntradaBO.NoItem.ToString.PadLeft(3, "0"c)
            Result &= ValidarCampo.RetirarMarcadores(Format(NotaEntradaBO.DtEntrega, "yyyy/MM/dd")).
                PadLeft(8, "0"c)
            Result &=
                ValidarCampo.RetirarMarcadores(CStr(NotaEntradaBO.CdProdutoItem)).PadRight(60, " "c). _
                    Substring(0, 60)

            ' Quantity uses three implied decimals in 11 digits and money uses two in 12, and zero
            ' or Nothing both give all zeros. RetirarMarcadores runs after padding and cutting, so
            ' anything it removes makes that field shorter.
            If NotaEntradaBO.QtUnidadeItem <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.QtUnidadeItem*1000, 0).ToString.PadLeft(11, "0"c).Substring(0, 11))
            Else
                Result &= "0".PadLeft(11, "0"c)
            End If
            If NotaEntradaBO.VlTotal <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.VlTotal*100, 0).ToString.PadLeft(12, "0"c).Substring(0, 12))
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If
            If NotaEntradaBO.VlDesconto <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.VlDesconto*100, 0).ToString.PadLeft(12, "0"c).Substring(0, 12))
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If
            If NotaEntradaBO.VlBaseCalculoIcms <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.VlBaseCalculoIcms*100, 0).ToString.PadLeft(12, "0"c).
                            Substring(0, 12))
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If
            If NotaEntradaBO.VlBaseCalculoIcmsSt <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.VlBaseCalculoIcmsSt*100, 0).ToString.PadLeft(12, "0"c).
                            Substring(0, 12))
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If
            ' Rates are scaled by 100 into four digits, so 18 becomes "1800" and 17.5 becomes
            ' "1750". A rate of 100 or more gives five digits, and Substring drops the last one.
            If NotaEntradaBO.TxIcmsST <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.TxIcmsST*100, 0).ToString.PadLeft(4, "0"c).Substring(0, 4))
            Else
                Result &= "0".PadLeft(4, "0"c)
            End If
            If NotaEntradaBO.TxIcms <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.TxIcms*100, 0).ToString.PadLeft(4, "0"c).Substring(0, 4))
            Else
                Result &= "0".PadLeft(4, "0"c)
            End If
            If NotaEntradaBO.VlIpiItem <> Nothing Then
                Result &=
                    ValidarCampo.RetirarMarcadores(
                        Math.Round(NotaEntradaBO.VlIpiItem*100, 0).ToString.PadLeft(12, "0"c).Substring(0, 12))
            Else
                Result &= "0".PadLeft(12, "0"c)
            End If

            ' The access key closes the line without padding, so the total line length depends on
            ' it.
            Result &=
                ValidarCampo.RetirarMarcadores(NotaEntradaBO.DsChaveNfe)
            Return Result
        Catch ex As Exception
            Throw New Exception("Erro ao _gerar registro 88 STITNF : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds an 88 EAN line for one product's barcode: its length in two digits, product code in
    ''' 14, description in 53, unit in 6, the barcode in 14, then 32 blanks. PessoaBO is checked,
    ''' but none of its fields go into this line. For example, a 13-digit barcode gives "13" in the
    ''' length field.
    ''' </summary>
    Private Function _gerarArquivoRegistro88EAN(EstoqueBO As EstoqueBO)
        Try

            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            'Identificador de Registro
            Dim Result As String = "88"
            'Código EAN
            Result &= "EAN"
            'Tamanho do código de barras
            Result &= ValidarCampo.RetirarMarcadores(EstoqueBO.CdCodBarras.Length).PadLeft(2, "0"c)
            'Código do produto
            Result &=
                ValidarCampo.RetirarMarcadores(CStr(EstoqueBO.CdProduto)).PadLeft(14, "0"c).Substring(0,
                                                                                                               14)
            'Descrição do Produto
            Result &= ValidarCampo.RemoveAcentos(EstoqueBO.NmProduto).PadRight(53, " "c).Substring(0, 53)
            'Unidade de medida
            Result &= EstoqueBO.CdUnidade.PadRight(6, " "c).Substring(0, 6)
            'Código de Barras
            Result &=
                EstoqueBO.CdCodBarras.PadRight(14, " "c).Substring(0, 14)
            'Espaço em branco
            Result &= New String(" ").PadRight(32, " "c)
            Return Result
        Catch ex As Exception
            ' A Nothing barcode or description fails inside the Try and comes back here with the
            ' record name prefixed to the message.
            Throw New Exception("Erro ao _gerar o registro 88 EAN" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the type 90 trailer from counts supplied by the caller: tax id, registration, an
    ''' optional "88" group total, the "99" grand total, then padding to 126 characters ending in
    ''' "1".
    ''' </summary>
    Private Function _gerarRegistro90(QtTotaDosRegistro As Integer, QtTotaDeRegistro88 As Integer)

        Try
            Dim PessoaBO As PessoaBO
            PessoaBO = Contexto.EmpresaUsuariaBO._obterPessoa(False)

            If PessoaBO Is Nothing Then Throw New Exception _
                ("Não foi possivel obter a Pessoa através da EmpresaUsuaria no arquivo CNAB240 Folha de Pagamento")
            Dim Result As String = "90"

            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdCgcCpf)
            Result &= ValidarCampo.RetirarMarcadores(PessoaBO.CdIEstRg).PadRight(14, " "c).Substring(0, 14)
            'Validar o grupamento
            'Caso exista algum grupo no arquivo, imprimir neste campo o identificador do grupo sintético,
            ' caso contrário, deixar campo em branco:
            'REGISTRO 10 G010
            'REGISTRO 88 STE
            'REGISTRO 88 STI
            If QtTotaDeRegistro88 > 0 Then
                ' The 88 pair is written only when there are 88 records, so with zero the line
                ' goes straight to the 99 total. PadLeft(2) leaves "88" unchanged.
                Result &= "88".PadLeft(2, "0"c)
                Result &= QtTotaDeRegistro88.ToString.PadLeft(8, "0"c)
            End If
            Result &= "99".PadLeft(2, "0"c)
            Result &= QtTotaDosRegistro.ToString.PadLeft(8, "0"c)
            ' For example, a 14-digit tax id gives 2+14+14 = 30 characters, and the 88 and 99
            ' pairs add 10 each to make 50. PadLeft(76) then adds 75 spaces before "1", giving 126
            ' in total. A line already 126 characters or longer is left as is.
            If Result.Length < 126 Then
                Result &= "1".PadLeft(Math.Abs(126 - Result.Length), " "c)
            End If

            Return Result

        Catch ex As Exception
            Throw New Exception("Erro ao _gerar  REGISTRO TIPO 90 - Totalização do Arquivo : " & ex.Message)
        End Try

    End Function


#End Region

End Class
