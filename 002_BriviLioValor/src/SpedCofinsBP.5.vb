' Writes the block 0 lines and the block A opening lines of a SPED PIS/COFINS text file. Each
' method asks an ISpedCofinsDAL from FabricaDeDados for rows through BDados, builds pipe-delimited
' lines and appends them to the shared StringBuilder. It also raises instance counters for each
' block's lines and for each register. _geraRegistro0990 writes the QtLinhasBloco0 total, so it
' must run after every other block 0 method. Child registers come right after their parent: 0205
' and 0206 follow each 0200 line, and A100 follows each A010 line. The block A methods move BDados
' across branch connections with _controlarConexaoFiliais and then return it to DsConexaoMatriz.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Text
Imports System.Transactions
Imports BriviLio.Valor.Controlador

Partial Public Class SpedCofinsBP

#Region "Geração dos registros"

#Region "BLOCO 0: ABERTURA, IDENTIFICAÇÃO E REFERÊNCIAS"

    ''' <summary>
    ''' Registro Identificador de produto
    ''' </summary>
    Private Sub _geraRegistro0200(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                         ByVal CdPessoaUsuaria As Integer,
                                         ByVal NotipoSped As Integer,
                                         ByVal DtInicio As Date,
                                         ByVal DtFinal As Date)
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim ListaProdutosBO As New List(Of ProdutoBO)
        Dim Conteudo As String
        Dim NmProduto As String = String.Empty
        Try
            ' Fetches the product rows for the company, SPED type and period; each row becomes one
            ' ProdutoBO in the list.
            dr = SpedCofinsDAL._registroSped0200SpedPisCofins(BDados, CdPessoaUsuaria, NotipoSped, DtInicio, DtFinal)

            Do While dr.Read
                Dim ProdutoBO As ProdutoBO
                ProdutoBO = New ProdutoBO(BDados)
                With ProdutoBO

                    ' Each null column gets a default, so the formatting loop never sees DBNull.
                    If Not dr.Item("CdProduto") Is DBNull.Value Then
                        .CdProduto = dr.Item("CdProduto")
                    Else
                        .CdProduto = 0
                    End If

                    If Not dr.Item("NmProduto") Is DBNull.Value Then
                        .NmProduto = dr.Item("NmProduto")
                    Else
                        .NmProduto = String.Empty
                    End If

                    If Not dr.Item("CdCodBarras") Is DBNull.Value Then
                        .CdCodBarras = dr.Item("CdCodBarras")
                    Else
                        .CdCodBarras = 0
                    End If

                    If Not dr.Item("CdUnidade") Is DBNull.Value Then
                        .CdUnidade = dr.Item("CdUnidade")
                    Else
                        .CdUnidade = String.Empty
                    End If

                    If Not dr.Item("CdTipo") Is DBNull.Value Then
                        .NoTipo = dr.Item("CdTipo")
                    Else
                        .NoTipo = "00"
                    End If

                    If Not dr.Item("DsClassificacaoFiscal") Is DBNull.Value Then
                        .DsClassificacaoFiscal = dr.Item("DsClassificacaoFiscal")
                    Else
                        .DsClassificacaoFiscal = String.Empty
                    End If

                    If Not dr.Item("TxIcms") Is DBNull.Value Then
                        .TxIcms = dr.Item("TxIcms")
                    Else
                        ' 9999 marks a missing ICMS rate; the formatting below turns it into an
                        ' empty field rather than a number.
                        .TxIcms = 9999
                    End If

                    If Not dr.Item("CdProdutoANP") Is DBNull.Value Then
                        .CdProdutoANP = dr.Item("CdProdutoANP")
                    Else
                        ' 0 means the product has no ANP code, and then no 0206 line is written.
                        .CdProdutoANP = 0
                    End If

                End With
                ListaProdutosBO.Add(ProdutoBO)
            Loop
            ' The reader is fully read and closed before any line is written, so the 0205 query
            ' run for each product starts after this reader is gone.
            dr.Close()

            ' Field order per line: register, product code, name, barcode, an empty field, unit,
            ' type, 8-character classification, three empty fields, then ICMS rate.
            For Each Item In ListaProdutosBO
                NmProduto = Item.NmProduto.ToString.Trim
                Conteudo = String.Empty
                Conteudo &= "|0200|"
                Conteudo &= Item.CdProduto.ToString & "|"
                Conteudo &= NmProduto & "|"
                ' Format with an empty format string just returns the trimmed value as text.
                Conteudo &= Format(Trim(Item.CdCodBarras), "") & "|"
                Conteudo &= "|"
                Conteudo &= Format(Trim(Item.CdUnidade), "") & "|"
                Conteudo &= Format(Item.NoTipo, "00") & "|"

                ' The fiscal classification is written only when it has exactly 8 characters after
                ' trimming; a 7-character value leaves the field empty.
                If Len(Trim(Item.DsClassificacaoFiscal)) = 8 Then
                    Conteudo &= Trim(Item.DsClassificacaoFiscal) & "|"
                Else
                    Conteudo &= "|"
                End If

                Conteudo &= "|"
                Conteudo &= "|"
                Conteudo &= "|"
                ' Zero prints the literal "0,00", the 9999 default prints an empty field, and any
                ' other rate uses "##0.00" with the current culture's decimal separator, so 18
                ' prints as "18,00" under a comma culture.
                If Item.TxIcms = "0" Then
                    Conteudo &= "0,00|"
                Else
                    If Item.TxIcms = "9999" Then
                        Conteudo &= "|"
                    Else
                        Conteudo &= Format(Item.TxIcms, "##0.00") & "|"
                    End If
                End If

                ' These counters feed the 0990 closing line, which reports the block 0 total.
                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0200 += 1

                ConteudoArquivoStringBuilder.AppendLine(Conteudo)

                ' Alteration lines (0205) and the ANP line (0206) are appended right after their
                ' product's 0200 line, keeping each child under its parent.
                _geraRegistro0205(ConteudoArquivoStringBuilder, CdPessoaUsuaria, Item.CdProduto, DtInicio, DtFinal)

                If Item.CdProdutoANP <> 0 Then
                    _geraRegistro0206(ConteudoArquivoStringBuilder, Item.CdProdutoANP)
                End If

            Next
        Catch ex As Exception
            ' NmProduto holds the last product formatted, or stays empty if the failure happened
            ' while reading rows.
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0200 (Identificação dos Produtos e Serviços): " & NmProduto & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' REGISTRO 0205 (Filho 0200) - QUANDO HOUVER MAIS DE UM NOME
    ''' Alteração do Item
    ''' </summary>
    Private Sub _geraRegistro0205(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader

        Try
            ' Fetches the name changes recorded for this one product within the period.
            dr = SpedCofinsDAL._registroSped0205(BDados, CdPessoaUsuaria, CdProduto, DtInicio, DtFinal)

            ' Each row gives one line: register, old name, start date, end date, product code.
            Do While dr.Read
                Dim Conteudo As String = String.Empty
                Conteudo &= "|0205|"
                Conteudo &= Trim(dr.Item("NmProduto")) & "|"
                ' "ddMMyyyy" gives eight digits with no separators: day, month, four-digit year.
                Conteudo &= Format(dr.Item("DtInicioAlteracao"), "ddMMyyyy") & "|"
                Conteudo &= Format(dr.Item("DtFimAlteracao"), "ddMMyyyy") & "|"
                Conteudo &= dr.Item("CdProduto") & "|"

                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0205 += 1

                ConteudoArquivoStringBuilder.AppendLine(Conteudo)

            Loop
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0205 (Alteração do Item); " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' REGISTRO 0206 (Filho 0200) - QUANDO HOUVER CODIGO ANP
    ''' Código do produto conforme tabela publicada pela ANP (Combustíveis)
    ''' </summary>
    Private Sub _geraRegistro0206(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdProdutoANP As Integer)
        Dim Conteudo As String

        Try
            Conteudo = String.Empty
            Conteudo &= "|0206|"
            ' Writes the single ANP code field; the caller only calls this for a nonzero code.
            Conteudo &= CdProdutoANP & "|"

            ConteudoArquivoStringBuilder.AppendLine(Conteudo)

            Me.QtLinhasBloco0 += 1
            Me.QtRegistro0206 += 1

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0206 (Código de Produto ANP): " & CdProdutoANP.ToString & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' REGISTRO 0208
    ''' </summary>
    Private Sub _geraRegistro0208(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    ''' <summary>
    ''' REGISTRO 0400: Tabela de Natureza da operação / Prestação 
    ''' </summary>
    Private Sub _geraRegistro0400(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub


    ''' <summary>
    ''' REGISTRO 0450: Informação Complementar do documento Fiscal
    ''' </summary>
    Private Sub _geraRegistro0450(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal CdPessoaUsuaria As Integer,
                                  ByVal DtInicio As DateTime, ByVal DtFinal As DateTime,
                                  ByRef NoTipoSped As Integer,
                                  ByVal NoOpcaoTributacaoReceitaFederal As NoOpcaoTributacaoReceitaFederal,
                                  ByVal NaoCumulativoLucroReal As Integer,
                                  ByVal IcExportaNotaConsumoPisCofins As Boolean,
                                  ByVal IcExportarNotaDeEntradaSemCredito As Boolean)

        Dim Conteudo As String
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader
        Dim NmIdCliente As Boolean
        Dim NmObservacao As Boolean
        Try
            ' Passes every tax option and export flag to the query, so the rows depend on the same
            ' settings as the rest of the file.
            dr = SpedCofinsDAL._registroSped0450(BDados, CdPessoaUsuaria, DtInicio, DtFinal, NoTipoSped, NoOpcaoTributacaoReceitaFederal, NaoCumulativoLucroReal, IcExportaNotaConsumoPisCofins, IcExportarNotaDeEntradaSemCredito)

            Do While dr.Read

                ' Rows whose NoSituacao is 2 are skipped entirely.
                If dr.Item("NoSituacao") <> 2 Then

                    ' Concatenating with "" turns DBNull into an empty string, so a null
                    ' NmIdCliente counts as blank. The flag allows at most one "01" line per call,
                    ' however many rows have a value.
                    If Trim(dr.Item("NmIdCliente") & "") <> "" And NmIdCliente = False Then
                        Conteudo = "|"
                        Conteudo &= "0450|"
                        Conteudo &= "01|"
                        Conteudo &= "Observacao 1|"

                        Me.QtLinhasBloco0 += 1
                        Me.QtRegistro0450 += 1

                        ConteudoArquivoStringBuilder.AppendLine(Conteudo)
                        NmIdCliente = True
                    End If


                    ' The same one-time rule writes at most one "02" line, so this method emits
                    ' zero, one or two 0450 lines. Their descriptions are fixed text, not the row
                    ' values.
                    If Trim(dr.Item("NmObservacao") & "") <> "" And NmObservacao = False Then
                        Conteudo = "|"
                        Conteudo &= "0450|"
                        Conteudo &= "02|"
                        Conteudo &= "Observacao 2|"

                        Me.QtLinhasBloco0 += 1
                        Me.QtRegistro0450 += 1

                        ConteudoArquivoStringBuilder.AppendLine(Conteudo)
                        NmObservacao = True
                    End If

                End If
            Loop
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0450 (Informação complementar NF) " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' REGISTRO 0500: Plano de Contas Contábeis
    ''' </summary>
    Private Sub _geraRegistro0500(ByRef ConteudoArquivoStringBuilder As StringBuilder, ByVal CdPessoaUsuaria As Integer, ByVal CdCnpjOucCpf As String)
        Dim Conteudo As String
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader
        ' The document number is computed once and repeated as the last field of every 0500 line.
        Dim _CnpjCpf As String = ValidarCampo.RetirarMarcadores(CdCnpjOucCpf).ToString

        Try
            ' Reads the chart of accounts for the company with no period filter.
            dr = SpedCofinsDAL._registroSped0500(BDados, CdPessoaUsuaria)

            Do While dr.Read
                Conteudo = String.Empty
                Conteudo &= "|0500|"
                Conteudo &= Format(dr.Item("DtInclusaoOuAlteracao"), "ddMMyyyy") & "|"
                ' The nature code is formatted to two digits, e.g. 1 becomes "01".
                Conteudo &= Format(dr.Item("NoNatureza"), "00") & "|"
                Conteudo &= dr.Item("DsIndicadorConta") & "|"
                Conteudo &= dr.Item("NoNivelConta") & "|"
                Conteudo &= dr.Item("DsIdentificacaoContaContabil") & "|"
                Conteudo &= dr.Item("NmContaContabil") & "|"
                Conteudo &= dr.Item("DsContaReferenciadoRFB") & "|"
                Conteudo &= _CnpjCpf & "|"

                Me.QtLinhasBloco0 += 1
                Me.QtRegistro0500 += 1

                ConteudoArquivoStringBuilder.AppendLine(Conteudo)

            Loop
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado os registros 0500 (Contas contábil); " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' REGISTRO 0600: Centro de Custos
    ''' </summary>
    Private Sub _geraRegistro0600(ByRef ConteudoArquivoStringBuilder As StringBuilder)

    End Sub

    ''' <summary>
    ''' REGISTRO 0990: Encerramento do Bloco 0
    ''' </summary>
    Private Sub _geraRegistro0990(ByRef ConteudoArquivoStringBuilder As StringBuilder)
        Dim Conteudo As String

        Try
            ' The counter is raised before the line is composed, so the total includes the 0990
            ' line itself. If 12 block 0 lines were counted before, it writes 13.
            Me.QtLinhasBloco0 += 1
            Me.QtRegistro0990 += 1

            Conteudo = String.Empty
            Conteudo &= "|0990|"
            Conteudo &= QtLinhasBloco0 & "|"

            ConteudoArquivoStringBuilder.AppendLine(Conteudo)
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro 0990 (ENCERRAMENTO DO BLOCO 0); " & ex.Message)
        End Try
    End Sub

#End Region

#Region "BLOCO A"

    ''' <summary>
    ''' REGISTRO A001: Abertura do Bloco A
    ''' </summary>
    Private Sub _geraRegistroA001(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal DtInicio As Date,
                                  ByVal DtFinal As Date,
                                  ByVal SpedPisCofinsConsolidado As Integer)

        Dim Conteudo As String
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader
        Dim IcBlocoA As Boolean
        Dim Ic0140 As Boolean


        Try
            Conteudo = String.Empty
            Conteudo &= "|A001|"

            ' A consolidated SPED type, or a company that does not export consumption notes, gets
            ' indicator 1 with no database lookup.
            If Contexto.EmpresaUsuariaBO.NoTipoSpedPisCofins = SpedPisCofinsConsolidado OrElse Contexto.EmpresaUsuariaBO.IcExportaNotaConsumoPisCofins = False Then
                Conteudo &= "1|"
            Else

                ' Checks each branch connection in turn and stops at the first branch that has
                ' A100 rows or 0140 rows.
                For Each ItemConexao In Me.ListConexaoEmpresasBO
                    _controlarConexaoFiliais(ItemConexao, String.Empty)
                    BDados.AbrirConexao()

                    dr = SpedCofinsDAL._registroSpedA100(Me.BDados, ItemConexao.CdPessoaUsuaria, DtInicio, DtFinal)

                    If dr.HasRows Then
                        IcBlocoA = True
                        ' Exit For leaves the reader open; the Finally block closes it.
                        Exit For
                    Else
                        IcBlocoA = False
                    End If

                    dr.Close()

                    ' Only reached when this branch has no A100 rows.
                    dr = SpedCofinsDAL._registroSped0140(Me.BDados, ItemConexao.CdPessoaUsuaria)

                    If dr.HasRows Then
                        Ic0140 = True
                        Exit For
                    Else
                        Ic0140 = False
                    End If

                    dr.Close()
                Next ItemConexao

                ' BDados goes back to the matrix connection, so later registers query the matrix
                ' and not the last branch checked.
                _controlarConexaoFiliais(Nothing, Me.DsConexaoMatriz)
                BDados.AbrirConexao()

                ' Indicator 0 (block has data) if any branch had A100 or 0140 rows; with an empty
                ' branch list both flags stay False and 1 is written.
                If IcBlocoA = True OrElse Ic0140 = True Then
                    Conteudo &= "0|"
                Else
                    Conteudo &= "1|"
                End If

            End If

            ConteudoArquivoStringBuilder.AppendLine(Conteudo)
            Me.QtLinhasBlocoA += 1
            Me.QtRegistroA001 += 1
        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro A001 (Abertura do bloco A) " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' REGISTRO A010: Identificação do Estabelecimento que contratou ou prestou serviços
    ''' </summary>
    Private Sub _geraRegistroA010(ByRef ConteudoArquivoStringBuilder As StringBuilder,
                                  ByVal NotipoSped As Integer,
                                  ByVal DtInicio As Date,
                                  ByVal DtFinal As Date)
        Dim Conteudo As String
        Dim SpedCofinsDAL As ISpedCofinsDAL = FabricaDeDados.FabricarSpedCofinsDAL()
        Dim dr As Common.DbDataReader
        Dim IcBlocoA As Boolean

        Try
            ' Each branch is checked on its own connection, and A010 is written only for branches
            ' with A100 rows in the period.
            For Each ItemConexao In Me.ListConexaoEmpresasBO
                _controlarConexaoFiliais(ItemConexao, String.Empty)
                BDados.AbrirConexao()

                dr = SpedCofinsDAL._registroSpedA100(Me.BDados, ItemConexao.CdPessoaUsuaria, DtInicio, DtFinal)

                IcBlocoA = False
                If dr.HasRows Then
                    IcBlocoA = True
                End If

                ' The reader is closed before _geraRegistroA100 runs, because that method runs its
                ' own query on the same BDados.
                If Not dr Is Nothing Then
                    dr.Close()
                End If

                If IcBlocoA = True Then
                    Conteudo = String.Empty
                    Conteudo &= "|A010|"
                    Conteudo &= ValidarCampo.RetirarMarcadores(ItemConexao.CdCnpjOucCpf) & "|"

                    Me.QtLinhasBlocoA += 1
                    Me.QtRegistroA010 += 1

                    ConteudoArquivoStringBuilder.AppendLine(Conteudo)

                    ' A100 lines are written while BDados still points at this branch, right after
                    ' its A010 line.
                    _geraRegistroA100(ConteudoArquivoStringBuilder, ItemConexao.CdPessoaUsuaria, NotipoSped, DtInicio, DtFinal)
                End If

            Next ItemConexao

            'Me reposiciono na matriz
            _controlarConexaoFiliais(Nothing, Me.DsConexaoMatriz)
            BDados.AbrirConexao()

        Catch ex As Exception
            Throw New Exception("Houve um erro quando estava sendo gerado o registro A010 (Identificação do Estabelecimento que contratou ou prestou serviços) " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

#End Region

#End Region


End Class
