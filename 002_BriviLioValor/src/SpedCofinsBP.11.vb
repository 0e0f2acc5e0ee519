' Builds the pipe-delimited lines for the closing of block C and for block D of a SPED
' contributions text file, appending each line to a shared StringBuilder passed by reference and
' bumping class-level line and record counters. Each generator gets a DAL from FabricaDeDados,
' reads rows from BDados through a DbDataReader, turns each row into one "|CODE|field|...|" line
' and closes the reader in a Finally. D010 ties block D together: it writes its own line, then
' calls D100 (which follows each of its lines with D101 and D105), then the other D generators in
' a fixed order. C990 writes the running block C line total, so it must run after every other
' block C line has been counted. Option Strict Off lets reader values typed as Object be
' formatted, multiplied and assigned to typed properties through late binding.
Option Strict Off
Option Explicit On

Imports System.Text
Imports BriviLio.Valor.DTO
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador.Mensagens
Imports System.Transactions

Partial Public Class SpedCofinsBP

    ''' <summary>
    ''' Writes one C501 line per row the DAL returns for this entry number. Codes use the "00"
    ''' pattern and amounts use "########0.00", so a CST of 1 becomes "01" and a total of 1500
    ''' becomes "1500.00". The decimal separator follows the current culture. The account field
    ''' comes from the context parameters rather than from the row, so every C501 line in a run
    ''' carries the same account.
    ''' </summary>
    Private Sub _geraRegistroC501(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Dim _StrLinha As String
        Dim _dr As Common.DbDataReader = Nothing
        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try
            _dr = _SpedCofinsDal._registroSpedC501(BDados, CdPessoaUsuaria, NoEntrada)
            While (_dr.Read)
                _StrLinha = String.Empty
                _StrLinha &= "|C501|"
                _StrLinha &= Format(_dr("NoCstEntrada"), "00") & "|"
                _StrLinha &= Format(_dr("VlTotal"), "########0.00") & "|"
                _StrLinha &= Format(_dr("CdNaturezaBaseCalculo"), "00") & "|"
                _StrLinha &= Format(_dr("VlBaseCalculo"), "########0.00") & "|"
                _StrLinha &= Format(_dr("TxPis"), "#0.00") & "|"
                _StrLinha &= Format(_dr("VlPis"), "########0.00") & "|"
                _StrLinha &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC501 & "|"
                ' These counters belong to the class and keep growing across calls; C990 later
                ' writes QtLinhasBlocoC as the block total.
                QtLinhasBlocoC += 1
                QtRegistroC501 += 1
                ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
            End While
        Catch ex As Exception
            ' The rethrown message puts the record name in front of the original message, so the
            ' caller can tell which generator failed.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C501; " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors C501 line for line, using the COFINS rate, the COFINS value and the C505 account
    ''' parameter, and adds to the same block C line counter. A change to the field layout of one
    ''' usually needs the same change in the other.
    ''' </summary>
    Private Sub _geraRegistroC505(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal NoEntrada As Integer)
        Dim _StrLinha As String
        Dim _dr As Common.DbDataReader = Nothing
        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try
            _dr = _SpedCofinsDal._registroSpedC505(BDados, CdPessoaUsuaria, NoEntrada)
            While (_dr.Read)
                _StrLinha = String.Empty
                _StrLinha &= "|C505|"
                _StrLinha &= Format(_dr("NoCstEntrada"), "00") & "|"
                _StrLinha &= Format(_dr("VlTotal"), "########0.00") & "|"
                _StrLinha &= Format(_dr("CdNaturezaBaseCalculo"), "00") & "|"
                _StrLinha &= Format(_dr("VlBaseCalculo"), "########0.00") & "|"
                _StrLinha &= Format(_dr("TxCofins"), "#0.00") & "|"
                _StrLinha &= Format(_dr("VlCofins"), "########0.00") & "|"
                _StrLinha &= Contexto.ParametroSpedPisCofinsBO.DsIdentificacaoContaContabilC505 & "|"
                QtLinhasBlocoC += 1
                QtRegistroC505 += 1
                ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
            End While
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros C505; " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    Private Sub _geraRegistroC509(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroC600(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroC601(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroC605(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroC609(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    ''' <summary>
    ''' The counter goes up before the line is built, so the total includes the C990 line itself. If
    ''' 11 block C lines were counted before this call, the counter becomes 12 and the line written
    ''' is "|C990|12|".
    ''' </summary>
    Private Sub _geraRegistroC990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Try
            QtLinhasBlocoC += 1
            QtRegistroC990 += 1

            Dim StrLinha As String
            StrLinha = String.Empty
            StrLinha &= "|C990|"
            StrLinha &= QtLinhasBlocoC & "|"
            ConteudoArquivoStringBuilder.AppendLine(StrLinha)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro C990; " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the block D opening line with a single indicator. It is "0" only when the company's
    ''' tax option equals the NaoCumulativoLucroReal value passed in and IcExisteRegistroBlocoD is
    ''' true. Every other combination writes "1", including a matching option with no block D
    ''' records.
    ''' </summary>
    Private Sub _geraRegistroD001(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal IcExisteRegistroBlocoD As Boolean, ByVal NaoCumulativoLucroReal As Integer)
        Try
            Dim _StrLinha As String
            _StrLinha = String.Empty
            _StrLinha &= "|D001|"
            If Contexto.EmpresaUsuariaBO.NoOpcaoTributacaoReceitaFederal = NaoCumulativoLucroReal Then
                If IcExisteRegistroBlocoD Then
                    _StrLinha &= "0|"
                Else
                    _StrLinha &= "1|"
                End If
            Else
                _StrLinha &= "1|"
            End If
            QtLinhasBlocoD += 1
            QtRegistroD001 += 1
            ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D001 (NF serviços de comunicação e transportes); " & ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rows returned for the 0140 query into a list, then makes one pass per row. A pass
    ''' writes a D010 line with the stripped CNPJ and then runs the D child generators, but only
    ''' when D100 or D500 data exists for the period. The existence checks and the child generators
    ''' use this method's parameters, not fields of the current row.
    ''' </summary>
    Private Sub _geraRegistroD010(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DsCNPJ As String, ByVal DtInicial As Date, ByVal DtFinal As Date)

        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListaSped0140 As List(Of Registro0140CofinsVO) = New List(Of Registro0140CofinsVO)
        Dim _StrLinha As String
        ' The CNPJ is stripped once through ValidarCampo.RetirarMarcadores and the same value is
        ' reused on every D010 line.
        Dim _Cnpj As String = ValidarCampo.RetirarMarcadores(DsCNPJ)

        Try
            _dr = _SpedCofinsDal._registroSped0140(BDados, CdPessoaUsuaria)
            With _dr
                While .Read
                    Dim _Registro0140CofinsVO As Registro0140CofinsVO = New Registro0140CofinsVO
                    With _Registro0140CofinsVO
                        ' Each nullable column falls back to String.Empty, so later code never
                        ' sees DBNull on these properties.
                        If _dr("NmPessoa") IsNot DBNull.Value Then
                            .NmPessoa = _dr("NmPessoa")
                        Else
                            .NmPessoa = String.Empty
                        End If

                        If _dr("CdCgcCpf") IsNot DBNull.Value Then
                            .CdCgcCpf = _dr("CdCgcCpf")
                        Else
                            .CdCgcCpf = String.Empty
                        End If

                        If _dr("DsSiglaUF") IsNot DBNull.Value Then
                            .DsSiglaUF = _dr("DsSiglaUF")
                        Else
                            .DsSiglaUF = String.Empty
                        End If

                        If _dr("CdIEstRg") IsNot DBNull.Value Then
                            .CdIEstRg = _dr("CdIEstRg")
                        Else
                            .CdIEstRg = String.Empty
                        End If

                        If _dr("CdCidadeIBGE") IsNot DBNull.Value Then
                            .CdCidadeIBGE = _dr("CdCidadeIBGE")
                        Else
                            .CdCidadeIBGE = String.Empty
                        End If

                        If _dr("CdPessoaUsuaria") IsNot DBNull.Value Then
                            .CdPessoaUsuaria = _dr("CdPessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = String.Empty
                        End If
                    End With
                    _ListaSped0140.Add(_Registro0140CofinsVO)
                End While
            End With

            ' The reader is closed before the loop so that the child generators' own queries on
            ' BDados start with no reader from this method still open. That is why the rows are
            ' buffered in a list first. The Finally may close it again.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If

            For Each RegistroSped0140 In _ListaSped0140
                ' OrElse skips the D500 check when D100 data already exists for the period.
                If _ExisteRegistroSpedD100(CdPessoaUsuaria, DtInicial, DtFinal) OrElse _ExisteRegistroSpedD500(CdPessoaUsuaria, DtInicial, DtFinal) Then
                    _StrLinha = String.Empty
                    _StrLinha &= "|D010|"
                    _StrLinha &= _Cnpj & "|"
                    QtLinhasBlocoD += 1
                    QtRegistroD010 += 1
                    ConteudoArquivoStringBuilder.AppendLine(_StrLinha)

                    ' The call order fixes the order of the lines in the file, so D100 lines and
                    ' their children come before anything written by the D500 generator.
                    _geraRegistroD100(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicial, DtFinal)
                    _geraRegistroD200(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
                    _geraRegistroD300(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
                    _geraRegistroD350(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
                    _geraRegistroD500(ConteudoArquivoStringBuilder, CdPessoaUsuaria, DtInicial, DtFinal)
                    _geraRegistroD600(ConteudoArquivoStringBuilder, CdPessoaUsuaria)
                End If

            Next
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D010; " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Buffers the period's D100 rows into value objects, closes the reader, and then writes one
    ''' D100 line per object. Each D100 line is followed at once by its D101 and D105 lines, so the
    ''' child lines sit directly under their parent in the file.
    ''' </summary>
    Private Sub _geraRegistroD100(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL
        Dim _dr As Common.DbDataReader = Nothing
        Dim _ListaSpedD100 As List(Of RegistroD100CofinsVO) = New List(Of RegistroD100CofinsVO)
        Dim _StrLinha As String

        Try
            _dr = _SpedCofinsDal._registroSpedD100(BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            With _dr
                While .Read
                    Dim _RegistroD100CofinsVO As RegistroD100CofinsVO = New RegistroD100CofinsVO
                    With _RegistroD100CofinsVO
                        ' Nullable numeric columns default to 0 and the text columns default to
                        ' String.Empty. This lets the formatting loop below concatenate and format
                        ' every property without null checks.
                        If _dr("CdFornecedor") IsNot DBNull.Value Then
                            .CdFornecedor = _dr("CdFornecedor")
                        Else
                            .CdFornecedor = 0
                        End If

                        If _dr("CdModelo") IsNot DBNull.Value Then
                            .CdModelo = _dr("CdModelo")
                        Else
                            .CdModelo = 0
                        End If

                        If _dr("DsChaveCte") IsNot DBNull.Value Then
                            .DsChaveCte = _dr("DsChaveCte")
                        Else
                            .DsChaveCte = String.Empty
                        End If

                        If _dr("DsSerie") IsNot DBNull.Value Then
                            .DsSerie = _dr("DsSerie")
                        Else
                            .DsSerie = 0
                        End If

                        If _dr("CdSubSerie") IsNot DBNull.Value Then
                            .CdSubSerie = _dr("CdSubSerie")
                        Else
                            .CdSubSerie = 0
                        End If


                        If _dr("NoCtrc") IsNot DBNull.Value Then
                            .NoCtrc = _dr("NoCtrc")
                        Else
                            .NoCtrc = 0
                        End If

                        If _dr("DtEmissaoCtrc") IsNot DBNull.Value Then
                            .DtEmissaoCtrc = _dr("DtEmissaoCtrc")
                        Else
                            .DtEmissaoCtrc = "0"
                        End If

                        If _dr("VlFrete") IsNot DBNull.Value Then
                            .VlFrete = _dr("VlFrete")
                        Else
                            .VlFrete = 0
                        End If

                        If _dr("NoPagadorFrete") IsNot DBNull.Value Then
                            .NoPagadorFrete = _dr("NoPagadorFrete")
                        Else
                            .NoPagadorFrete = 0
                        End If

                        If _dr("VlBaseCalculoIcms") IsNot DBNull.Value Then
                            .VlBaseCalculoIcms = _dr("VlBaseCalculoIcms")
                        Else
                            .VlBaseCalculoIcms = 0
                        End If

                        If _dr("VlIcms") IsNot DBNull.Value Then
                            .VlIcms = _dr("VlIcms")
                        Else
                            .VlIcms = 0
                        End If
                        If _dr("VlIsenta") IsNot DBNull.Value Then
                            .VlIsenta = _dr("VlIsenta")
                        Else
                            .VlIsenta = 0
                        End If

                        If _dr("VlOutras") IsNot DBNull.Value Then
                            .VlOutras = _dr("VlOutras")
                        Else
                            .VlOutras = 0
                        End If

                        If _dr("CdCidadeRemetente") IsNot DBNull.Value Then
                            .CdCidadeRemetente = _dr("CdCidadeRemetente")
                        Else
                            .CdCidadeRemetente = 0
                        End If

                        If _dr("CdCidadeDestinatario") IsNot DBNull.Value Then
                            .CdCidadeDestinatario = _dr("CdCidadeDestinatario")
                        Else
                            .CdCidadeDestinatario = 0
                        End If

                        If _dr("CdTipoCtrc") IsNot DBNull.Value Then
                            .CdTipoCtrc = _dr("CdTipoCtrc")
                        Else
                            .CdTipoCtrc = 0
                        End If

                        If _dr("DsIdentificacaoContaContabilD100") IsNot DBNull.Value Then
                            .DsIdentificacaoContaContabilD100 = _dr("DsIdentificacaoContaContabilD100")
                        Else
                            .DsIdentificacaoContaContabilD100 = String.Empty
                        End If
                    End With
                    _ListaSpedD100.Add(_RegistroD100CofinsVO)
                End While
            End With

            If _dr IsNot Nothing Then
                _dr.Close()
            End If

            For Each RegistroSpedD100 In _ListaSpedD100
                _StrLinha = String.Empty
                _StrLinha &= "|D100|"
                _StrLinha &= "0|" 'Ind Oper 0 Aquisição
                _StrLinha &= "1|" 'Ind Emit 1 emissão terceiros
                _StrLinha &= RegistroSpedD100.CdFornecedor & "|"
                _StrLinha &= Format(RegistroSpedD100.CdModelo, "00") & "|"
                _StrLinha &= "00|"
                ' When an electronic key is present, the series field is the three characters that
                ' start at position 23 of the key. Otherwise the stored DsSerie is used.
                If RegistroSpedD100.DsChaveCte <> "" Then
                    _StrLinha &= Mid(RegistroSpedD100.DsChaveCte, 23, 3) & "|"
                Else
                    _StrLinha &= RegistroSpedD100.DsSerie & "|"
                End If
                ' A zero subseries is written as an empty field, so "|D100|...|0|" never appears
                ' for it.
                If RegistroSpedD100.CdSubSerie = 0 Then
                    _StrLinha &= "" & "|"
                Else
                    _StrLinha &= RegistroSpedD100.CdSubSerie & "|"
                End If
                _StrLinha &= RegistroSpedD100.NoCtrc & "|"
                If RegistroSpedD100.DsChaveCte Is DBNull.Value Then
                    _StrLinha &= "|"
                Else
                    _StrLinha &= RegistroSpedD100.DsChaveCte & "|"
                End If
                ' The emission date is written twice in ddMMyyyy form, filling two consecutive
                ' date fields with the same value.
                _StrLinha &= Format(RegistroSpedD100.DtEmissaoCtrc, "ddMMyyyy") & "|"
                _StrLinha &= Format(RegistroSpedD100.DtEmissaoCtrc, "ddMMyyyy") & "|"
                ' These two lines add two empty fields.
                _StrLinha &= "|"
                _StrLinha &= "|"
                ' VlFrete fills two fields, before and after the fixed zero amount and the freight
                ' payer number.
                _StrLinha &= Format(RegistroSpedD100.VlFrete, "########0.00") & "|"
                _StrLinha &= Format(0, "########0.00") & "|"
                _StrLinha &= RegistroSpedD100.NoPagadorFrete & "|"
                _StrLinha &= Format(RegistroSpedD100.VlFrete, "########0.00") & "|"
                _StrLinha &= Format(RegistroSpedD100.VlBaseCalculoIcms, "########0.00") & "|"
                _StrLinha &= Format(RegistroSpedD100.VlIcms, "########0.00") & "|"
                ' The isenta and outras amounts are summed into one field. For example, 200 isenta
                ' plus 50 outras is written as "250.00".
                _StrLinha &= Format(RegistroSpedD100.VlIsenta + RegistroSpedD100.VlOutras, "########0.00") & "|"
                _StrLinha &= "|" 'Cod Info Complementar
                _StrLinha &= RegistroSpedD100.DsIdentificacaoContaContabilD100 & "|"
                QtLinhasBlocoD += 1
                QtRegistroD100 += 1
                ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
                ' The CT-e type, supplier and number from the buffered row are the keys that the
                ' D101 and D105 queries use to find this document's rows.
                _geraRegistroD101(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroSpedD100.CdTipoCtrc, RegistroSpedD100.CdFornecedor, RegistroSpedD100.NoCtrc)
                _geraRegistroD105(ConteudoArquivoStringBuilder, CdPessoaUsuaria, RegistroSpedD100.CdTipoCtrc, RegistroSpedD100.CdFornecedor, RegistroSpedD100.NoCtrc)
            Next

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D100 (Aquisição de Serviços de Transporte); " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes one D101 line per row matching the CT-e keys. The constant fields "9", "50" and "14"
    ''' are the same on every line; only the amounts, the rate and the account come from the row.
    ''' </summary>
    Private Sub _geraRegistroD101(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer)
        Dim _dr As Common.DbDataReader = Nothing
        Dim _StrLinha As String
        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try
            _dr = _SpedCofinsDal._registroSpedD101(BDados, CdPessoaUsuaria, CdTipoCtrc, CdFornecedor, NoCtrc)
            While (_dr.Read)
                _StrLinha = String.Empty
                _StrLinha &= "|D101|"
                _StrLinha &= "9|"
                _StrLinha &= Format(_dr("VlNf"), "#########0.00") & "|"
                _StrLinha &= "50|"
                _StrLinha &= "14|"
                _StrLinha &= Format(_dr("VlFrete"), "#########0.00") & "|"
                _StrLinha &= Format(_dr("TxPis"), "##0.00") & "|"
                ' The PIS value is recomputed here as freight times rate over 100, rounded to two
                ' places, instead of being read from the row. For example, freight 1000 at rate
                ' 1.65 gives 16.5, written as "16.50". Math.Round uses its default to-even rule on
                ' midpoints.
                _StrLinha &= Format(Math.Round(_dr("VlFrete") * _dr("TxPis") / 100, 2), "#########0.00") & "|"
                ' The account column is concatenated as it comes from the reader, with no DBNull
                ' fallback like the one in D100.
                _StrLinha &= _dr("DsIdentificacaoContaContabilD101") & "|"
                QtLinhasBlocoD += 1
                QtRegistroD101 += 1
                ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
            End While
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D101; " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors D101 with the COFINS rate and the D105 account column and adds to the same block D
    ''' counter. The COFINS value is computed the same way: freight 1000 at rate 7.6 gives 76,
    ''' written as "76.00".
    ''' </summary>
    Private Sub _geraRegistroD105(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal CdTipoCtrc As Integer, ByVal CdFornecedor As Integer, ByVal NoCtrc As Integer)
        Dim _dr As Common.DbDataReader = Nothing
        Dim _StrLinha As String
        Dim _SpedCofinsDal As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL

        Try
            _dr = _SpedCofinsDal._registroSpedD105(BDados, CdPessoaUsuaria, CdTipoCtrc, CdFornecedor, NoCtrc)
            While (_dr.Read)
                _StrLinha = String.Empty
                _StrLinha &= "|D105|"
                _StrLinha &= "9|"
                _StrLinha &= Format(_dr("VlNf"), "#########0.00") & "|"
                _StrLinha &= "50|"
                _StrLinha &= "14|"
                _StrLinha &= Format(_dr("VlFrete"), "#########0.00") & "|"
                _StrLinha &= Format(_dr("TxCofins"), "##0.00") & "|"
                _StrLinha &= Format(Math.Round(_dr("VlFrete") * _dr("TxCofins") / 100, 2), "#########0.00") & "|"
                _StrLinha &= _dr("DsIdentificacaoContaContabilD105") & "|"
                QtLinhasBlocoD += 1
                QtRegistroD105 += 1
                ConteudoArquivoStringBuilder.AppendLine(_StrLinha)
            End While
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros D105; " & ex.Message)
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
    End Sub

    Private Sub _geraRegistroD111(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD200(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD201(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD205(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD209(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD300(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD309(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD350(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub

    Private Sub _geraRegistroD359(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer)
    End Sub
End Class
