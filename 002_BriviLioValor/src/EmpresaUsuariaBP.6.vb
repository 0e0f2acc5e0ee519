' Provides the service-level operations for EmpresaUsuariaBO records and several company-wide
' routines: saving, inclusion, change and deletion, a once-a-day maintenance routine, generation
' of a tax text file, and two text exports built from data readers. Most public methods open
' BDados, call _acessoPermitido, do their work and close the connection in a Finally block. The
' save and delete methods close the connection after the permission check and reopen it inside a
' RequiresNew TransactionScope, so that each batch commits or rolls back as a unit. The private
' factory functions hand out fresh EstoqueBP, KardexBP, NotaEntradaBP and FechamentoCartaoBP
' objects that share this object's BDados and usuarioVO.
Imports System.IO
Imports System.Data.Common
Imports System.Transactions
Imports System.Text
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.DFe
Imports System.ServiceModel.Syndication
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports System.Drawing.Imaging

Partial Public Class EmpresaUsuariaBP

    ''' <summary>
    ''' Salva uma lista de entidades do mesmo tipo. Este método verifica o estado das entidades e
    ''' insere ou atualiza a entidade no banco.
    ''' </summary>
    ''' <param name="EmpresaUsuariaBO">Array de Objetos EmpresaUsuariaBO</param>
    Public Sub Salvar(ByRef EmpresaUsuariaBO As List(Of EmpresaUsuariaBO))
        ' The permission check runs with the connection open because _acessoPermitido passes
        ' BDados to Contexto._obterUsuario.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here and reopened at the start of the scope, so that it is
            ' opened while the new RequiresNew transaction is the ambient one.
            Me.BDados.FecharConexao()
            Using tx As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each lEmpresaUsuariaBO As EmpresaUsuariaBO In EmpresaUsuariaBO
                    ' Only entities flagged FoiAtualizado are saved. A list with no flagged
                    ' entities, or an empty list, completes an empty transaction.
                    If lEmpresaUsuariaBO.FoiAtualizado Then
                        lEmpresaUsuariaBO.DefinirBDados(Me.BDados)
                        lEmpresaUsuariaBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar call returned. An exception leaves the
                ' Using block without Complete, so the scope rolls back the whole batch.
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on every path, including a failed permission check, so the connection is never
            ' left open by this method.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva uma entidade. Este método verifica o estado da entidade e
    ''' insere ou atualiza a entidade no banco.
    ''' </summary>
    Public Sub Salvar(ByRef EmpresaUsuariaBO As EmpresaUsuariaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using tx As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Unlike the list overload, this overload does not test FoiAtualizado; _salvar is
                ' always called.
                EmpresaUsuariaBO.DefinirBDados(Me.BDados)
                EmpresaUsuariaBO._salvar()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Cria uma nova entidade do tipo EmpresaUsuariaBO.
    ''' </summary>
    Public Function Novo() As EmpresaUsuariaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The Finally block still runs after this Return, so the connection is closed before
            ' the caller receives the new entity bound to BDados.
            Return New EmpresaUsuariaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inclui uma Entidade passada por parâmetro no banco de dados
    ''' </summary>
    ''' <param name="EmpresaUsuaria">Objeto do tipo EmpresaUsuariaBO a ser incluído</param>
    Public Function Incluir(ByRef EmpresaUsuaria As EmpresaUsuariaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' No TransactionScope is used here, unlike Salvar and Excluir. The insert runs
            ' directly on the connection opened above, and the Integer from _incluir is passed
            ' back unchanged.
            EmpresaUsuaria.DefinirBDados(Me.BDados)
            Return EmpresaUsuaria._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Altera uma Entidade no banco de dados.
    ''' </summary>
    ''' <param name="EmpresaUsuaria">Objeto do tipo EmpresaUsuariaBO a ser alterado</param>
    Public Sub Alterar(ByRef EmpresaUsuaria As EmpresaUsuariaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Like Incluir, this change runs without a TransactionScope on the connection opened
            ' above.
            EmpresaUsuaria.DefinirBDados(Me.BDados)
            EmpresaUsuaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclui uma Lista de Entidades do mesmo tipo do banco de dados.
    ''' </summary>
    ''' <param name="EmpresaUsuariaBO">Array de objetos EmpresaUsuariaBO</param>
    Public Sub Excluir(ByRef EmpresaUsuariaBO As List(Of EmpresaUsuariaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using tx As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Every entity in the list is deleted, whatever its state. A failure on any entity
                ' skips tx.Complete, which rolls back the deletions already made in the batch.
                For Each lEmpresaUsuariaBO As EmpresaUsuariaBO In EmpresaUsuariaBO
                    lEmpresaUsuariaBO.DefinirBDados(Me.BDados)
                    lEmpresaUsuariaBO._excluir()
                Next
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclui uma Entidade do banco de dados.
    ''' </summary>
    ''' <param name="EmpresaUsuariaBO">Objeto do tipo EmpresaUsuariaBO a ser excluído</param>
    Public Sub Excluir(ByRef EmpresaUsuariaBO As EmpresaUsuariaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using tx As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' A single deletion still gets its own RequiresNew scope, so it does not join any
                ' transaction the caller may have open.
                EmpresaUsuariaBO.DefinirBDados(Me.BDados)
                EmpresaUsuariaBO._excluir()
                tx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new EstoqueBP with the current BDados and usuarioVO and overwrites
    ''' _estoqueBP, so two calls return two distinct instances.
    ''' </summary>
    Private Function EstoqueBP() As EstoqueBP
        Me._estoqueBP = New EstoqueBP(Me.BDados, Me.usuarioVO)
        Return Me._estoqueBP
    End Function

    ''' <summary>
    ''' Follows the same pattern as EstoqueBP: a fresh KardexBP on every call, stored in _kardexBP.
    ''' </summary>
    Private Function KardexBP() As KardexBP
        Me._kardexBP = New KardexBP(Me.BDados, Me.usuarioVO)
        Return Me._kardexBP
    End Function

    ''' <summary>
    ''' Builds a fresh NotaEntradaBP on each call, stored in _notaEntradaBP;
    ''' _gerarAquivoDaApuracaoICMSST uses it for the notes section.
    ''' </summary>
    Private Function NotaEntradaBP() As NotaEntradaBP
        Me._notaEntradaBP = New NotaEntradaBP(Me.BDados, Me.usuarioVO)
        Return Me._notaEntradaBP
    End Function

    ''' <summary>
    ''' _rotinaDiaria calls this twice in a row, so each of its two card postings runs on a separate
    ''' FechamentoCartaoBP instance.
    ''' </summary>
    Private Function FechamentoCartaoBP() As FechamentoCartaoBP
        Me._fechamentoCartaoBP = New FechamentoCartaoBP(Me.BDados, Me.usuarioVO)
        Return Me._fechamentoCartaoBP
    End Function

#Region "Eventos"
    ''' <summary>
    ''' Raised by _gerarAquivoDaApuracaoICMSST with (current, total) pairs. Stage markers such as
    ''' (3, 7) are interleaved with per-item pairs such as (2, 15) on the same event.
    ''' </summary>
    Public Event AndamentoDaExportacao As AndamentoDaExportacaoEventHandler
    Public Event AndamentoRegistro As AndamentoRegistroEventHandler

#End Region

#Region "Métodos private"
    ''' <summary>
    ''' Returns True for each of the five names listed in the Select. Any other name throws
    ''' ErroGenericoException instead of returning False. The callers in this file pass only
    ''' "Incluir", "Alterar" and "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lbRetorno As Boolean = False
        Dim loUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                lbRetorno = True
                Exit Select
            Case "Incluir"
                lbRetorno = True
                Exit Select
            Case "Alterar"
                lbRetorno = True
                Exit Select
            Case "Excluir"
                lbRetorno = True
                Exit Select
            Case "Impremir"
                lbRetorno = True
                Exit Select
            Case Else
                ' The requested name is joined to the support hint before formatting, so the
                ' message ends with the name followed by the hint text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return lbRetorno

    End Function

#End Region

    Public Function ExcluirKardexSemVenda(ByVal CdPessoaUsuaria As Integer, ByVal DtUltimoFechamento As Date) As DbDataReader

    End Function

    ''' <summary>
    ''' The connection is opened only for the delegated call. The Finally block closes it even after
    ''' the Return value has been computed.
    ''' </summary>
    Public Function ObterDataDoUltimoFechamento(ByRef CdPessoaUsuaria As Integer) As Date
        Try
            Me.BDados.AbrirConexao()
            Return Me._obterDataDoUltimoFechamento(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same open/delegate/close pattern as ObterDataDoUltimoFechamento, delegating to the
    ''' fiscal variant.
    ''' </summary>
    Public Function ObterDataDoUltimoFechamentoFiscal(ByRef CdPessoaUsuaria As Integer) As Date
        Try
            Me.BDados.AbrirConexao()
            Return Me._obterDataDoUltimoFechamentoFiscal(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _rotinaDiaria at most once per calendar day for the company. Failures are reported
    ''' through DsMensagem and a False result rather than through an exception.
    ''' </summary>
    Public Function RotinaDiaria(ByVal CdPessoaUsuaria As Integer, ByRef DsMensagem As String) As Boolean
        Dim lbRetorno As Boolean = True
        Try
            Me.BDados.AbrirConexao()
            Dim loEmpresaUsuariaBO As EmpresaUsuariaBO = New EmpresaUsuariaBO(Me.BDados)
            With loEmpresaUsuariaBO
                .CdPessoaUsuaria = CdPessoaUsuaria
                ._consultar()
                ' Only the date parts are compared. A last run recorded yesterday gives a negative
                ' result and the routine runs. A run recorded earlier today gives zero, so nothing
                ' runs and the method returns True.
                If DateTime.Compare(loEmpresaUsuariaBO.DtUltimaRotinaDiaria.Date, Now.Date) < 0 Then
                    lbRetorno = Me._rotinaDiaria(CdPessoaUsuaria, DsMensagem)
                    If lbRetorno Then
                        ' The stamp is written only when the routine succeeded, so a failed run is
                        ' retried on the next call. Passing Now through CStr and Parse stores it
                        ' as formatted by the current culture, without fractional seconds.
                        .DtUltimaRotinaDiaria = DateTime.Parse(CStr(Now))
                        ._alterar()
                    End If
                End If
            End With
        Catch Exception As Exception
            ' Any exception is turned into a False result, and its message is placed in
            ' DsMensagem for the caller.
            DsMensagem = Exception.Message
            lbRetorno = False
        Finally
            Me.BDados.FecharConexao()
        End Try

        Return lbRetorno
    End Function

    ''' <summary>
    ''' Combines three results. The credit block runs only when FlBloqAutCredito is 1, and otherwise
    ''' counts as success. The 30-day sales average is always computed. The card postings are made
    ''' only when _obterNumeroDoBancoDeDados returns 0 and NoModoControleVendaCartao is 2. Both
    ''' settings come from Contexto.EmpresaUsuariaBO, not from a record loaded for CdPessoaUsuaria.
    ''' </summary>
    Friend Function _rotinaDiaria(ByVal CdPessoaUsuaria As Integer, ByRef DsMensagem As String) As Boolean
        Dim loEmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Dim lbRetorno As Boolean
        Dim lbRetornoVenda As Boolean
        Dim lbRetornoCartao As Boolean
        If Contexto.EmpresaUsuariaBO.FlBloqAutCredito = 1 Then
            lbRetorno = loEmpresaUsuariaDAL._bloqueiaAutomaticamenteCreditoClienteEmAtraso(Me.BDados, CdPessoaUsuaria)
        Else
            lbRetorno = True
        End If

        lbRetornoVenda = loEmpresaUsuariaDAL._calcularVendaMediaDeProdutosUltimos30Dias(Me.BDados, CdPessoaUsuaria)

        ' A non-zero database number together with card mode 2 produces only a message in
        ' DsMensagem. In every branch lbRetornoCartao ends up True.
        If (loEmpresaUsuariaDAL._obterNumeroDoBancoDeDados(Me.BDados, CdPessoaUsuaria) = 0) Then
            If (Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao = 2) Then
                Me.FechamentoCartaoBP()._incluirCreditoBancarioDeFechamentoCartao(CdPessoaUsuaria, 0)
                Me.FechamentoCartaoBP()._incluirDespesaDeFechamentoCartao(CdPessoaUsuaria, 0)
                lbRetornoCartao = True
            Else
                lbRetornoCartao = True
            End If
        Else
            If (Contexto.EmpresaUsuariaBO.NoModoControleVendaCartao = 2) Then
                DsMensagem = "Não foi possível gerar os lançamentos referente as vendas com cartão porque o sistema não está conectado ao banco principal (banco = zero)"
                lbRetornoCartao = True
            Else
                lbRetornoCartao = True
            End If
        End If

        ' The result is the And of the three flags, all of which are already computed. For
        ' example, a credit step returning True and a sales step returning False give False.
        Return lbRetorno And lbRetornoVenda And lbRetornoCartao
    End Function

    ''' <summary>
    ''' Builds the whole file in memory in the order 10, 11, the 88 groups, then 90, and writes it
    ''' to ArquivoStream in one call at the end. If any step throws, nothing is written to the
    ''' stream.
    ''' </summary>
    Public Function _gerarAquivoDaApuracaoICMSST(ByRef CdPessoaUsuaria As Integer, ByVal DtInicio As DateTime, ByVal DtFinal As DateTime, ByVal ArquivoStream As Stream) As Boolean
        Dim lbRetorno As Boolean = True
        Dim lsDadosArquivo As New StringBuilder
        Dim qtTotalLinhas As Integer = 0
        Dim qtRegistro88 As Integer = 0
        Dim qtTotalRegistros As Integer = 0
        Dim NrIndItemProcessado As Integer = 0
        Try
            Me.BDados.AbrirConexao()
            'Tipo 10
            RaiseEvent AndamentoDaExportacao(1, 7)
            ' qtTotalLinhas counts every line written, including the type 90 line itself;
            ' qtRegistro88 counts only the 88 lines.
            qtTotalLinhas += 1
            lsDadosArquivo.AppendLine(Me._gerarRegistroTipo10(CdPessoaUsuaria, DtInicio, DtFinal))
            'Tipo 11
            RaiseEvent AndamentoDaExportacao(2, 7)
            qtTotalLinhas += 1
            lsDadosArquivo.AppendLine(Me._gerarRegistroTipo11(CdPessoaUsuaria, DtInicio, DtFinal))
            'Registro 88
            Dim loRegistro88STESBOs As New List(Of EstoqueBO)
            ' Stock positions are requested up to DtFinal only, while each line is generated with
            ' DtInicio.
            loRegistro88STESBOs = Me.EstoqueBP.Registro88STES(CdPessoaUsuaria, DtFinal)
            RaiseEvent AndamentoDaExportacao(3, 7)
            NrIndItemProcessado = 0
            For Each lsInventario As EstoqueBO In loRegistro88STESBOs
                qtRegistro88 = qtRegistro88 + 1
                qtTotalLinhas = qtTotalLinhas + 1
                NrIndItemProcessado += 1
                lsDadosArquivo.AppendLine(Me._gerarRegistroTipo88STES(lsInventario, DtInicio))
                RaiseEvent AndamentoDaExportacao(NrIndItemProcessado, loRegistro88STESBOs.Count)
            Next

            Dim loRegistro88STITNFSBOs As New List(Of NotaEntradaBO)
            loRegistro88STITNFSBOs = Me.NotaEntradaBP.Registro88STITNFS(CdPessoaUsuaria, DtInicio, DtFinal)
            RaiseEvent AndamentoDaExportacao(4, 7)
            ' The item counter restarts for each group, so listeners see the count climb again
            ' from 1 for every section.
            NrIndItemProcessado = 0
            For Each loNfe As NotaEntradaBO In loRegistro88STITNFSBOs
                qtRegistro88 = qtRegistro88 + 1
                qtTotalLinhas = qtTotalLinhas + 1
                NrIndItemProcessado = NrIndItemProcessado + 1
                lsDadosArquivo.AppendLine(Me._gerarRegistro88STITNF(loNfe))
                RaiseEvent AndamentoDaExportacao(NrIndItemProcessado, loRegistro88STITNFSBOs.Count)
            Next
            'Registro 88EAN
            Dim loRegistro88EANBOs As New List(Of EstoqueBO)
            loRegistro88EANBOs = Me.EstoqueBP.Registro88EAN(CdPessoaUsuaria, DtInicio, DtFinal)
            RaiseEvent AndamentoDaExportacao(5, 7)
            NrIndItemProcessado = 0
            For Each lsEstoque As EstoqueBO In loRegistro88EANBOs
                NrIndItemProcessado = NrIndItemProcessado + 1
                ' Items whose CdCodBarras is Nothing produce no line and are not counted, but they
                ' still advance the progress count. For example, 4 items with one Nothing barcode
                ' give 3 lines.
                If Not lsEstoque.CdCodBarras Is Nothing Then
                    qtRegistro88 = qtRegistro88 + 1
                    qtTotalLinhas = qtTotalLinhas + 1
                    lsDadosArquivo.AppendLine(Me._gerarArquivoRegistro88EAN(lsEstoque))
                End If
                RaiseEvent AndamentoDaExportacao(NrIndItemProcessado, loRegistro88EANBOs.Count)
            Next
            'Tipo 90
            RaiseEvent AndamentoDaExportacao(7, 7)
            ' Worked example: 3 stock lines, 2 note lines and 3 EAN lines give qtRegistro88 = 8
            ' and qtTotalLinhas = 1 + 1 + 8 + 1 = 11 when passed to the type 90 record.
            qtTotalLinhas += 1
            lsDadosArquivo.AppendLine(Me._gerarRegistro90(qtTotalLinhas, qtRegistro88))
            ' AppendLine also puts a line break after the type 90 record, so the text ends with a
            ' newline.
            Texto.GravaArquivoTexto(ArquivoStream, lsDadosArquivo.ToString)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Declared without an As clause, so the method returns Object; the value it holds is the
    ''' concatenated string. Each non-null Ds_Resultado becomes one line ending in vbCrLf. Null rows
    ''' are skipped, and no rows give an empty string.
    ''' </summary>
    Public Function ConsultarEstoqueCST(ByRef CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim loEmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Dim loDbDataReader As DbDataReader = Nothing
        Dim lsResultado As String = String.Empty
        Try
            Me.BDados.AbrirConexao()
            loDbDataReader = loEmpresaUsuariaDAL._consultarEstoqueCST(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            While loDbDataReader.Read
                If loDbDataReader("Ds_Resultado") Is System.DBNull.Value Then
                Else
                    If lsResultado = String.Empty Then
                        lsResultado = loDbDataReader("Ds_Resultado") + vbCrLf
                    Else
                        lsResultado = lsResultado + loDbDataReader("Ds_Resultado") + vbCrLf
                    End If
                End If
            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not (loDbDataReader Is Nothing) Then
                ' The reader is closed only if the DAL call returned one. If that call threw,
                ' loDbDataReader is still Nothing.
                loDbDataReader.Close()
            End If
        End Try
        Return lsResultado
    End Function

    ''' <summary>
    ''' Produces semicolon-separated text with one line per reader row, with the header written only
    ''' before the first row. No rows give an empty string with no header. Numbers and dates are
    ''' formatted by Convert.ToString using the current culture.
    ''' </summary>
    Public Function ConsultarIntegracaoAserco(ByRef CdPessoaUsuaria As Integer, ByVal DtInicio As Date, ByVal DtFinal As Date)
        Dim loEmpresaUsuariaDAL As IEmpresaUsuariaDAL = FabricaDeDados.FabricarEmpresaUsuariaDAL()
        Dim loDbDataReader As DbDataReader = Nothing
        Dim lsResultado As String = String.Empty
        Try
            Me.BDados.AbrirConexao()
            loDbDataReader = loEmpresaUsuariaDAL._consultarIntegracaoAserco(Me.BDados, CdPessoaUsuaria, DtInicio, DtFinal)
            While loDbDataReader.Read

                ' lsResultado is empty only before the first row is processed, so this check adds
                ' the header exactly once.
                If lsResultado = String.Empty Then
                    lsResultado = "CnpjEmpresa;CodOperacao;DesOperacao;CodOrigem;DesOrigem;CodigoBanco;CodigoAgencia;CodigoConta;HistoricoLancamentoBancario;NomeParceiro;CNPJParceiro;NumeroNotaFiscal;DataEmissaoNotaFiscal;NumeroContaAPagarFornecedor;NumeroContaAReceber;ValorConta;DataPagamento;DataConciliacao;ValorLancamento;ValorSaldo;DesTipoDocumento;DesDespesa" + vbCrLf
                End If

                ' The 22 columns are appended in the header's order, and each null becomes a
                ' single space before the separator. A row whose CnpjEmpresa is null and whose
                ' CodOperacao is 5 starts " ;5;".
                If loDbDataReader("CnpjEmpresa") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("CnpjEmpresa") + ";"
                End If
                If loDbDataReader("CodOperacao") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    ' Numeric columns go through Convert.ToString so that + concatenates. With a
                    ' late-bound numeric value, + would otherwise try arithmetic with the ";"
                    ' string.
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("CodOperacao")) + ";"
                End If
                If loDbDataReader("DesOperacao") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("DesOperacao") + ";"
                End If
                If loDbDataReader("CodOrigem") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("CodOrigem")) + ";"
                End If
                If loDbDataReader("DesOrigem") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("DesOrigem") + ";"
                End If
                If loDbDataReader("CodigoBanco") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("CodigoBanco")) + ";"
                End If
                If loDbDataReader("CodigoAgencia") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("CodigoAgencia")) + ";"
                End If
                If loDbDataReader("CodigoConta") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("CodigoConta")) + ";"
                End If
                If loDbDataReader("HistoricoLancamentoBancario") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("HistoricoLancamentoBancario") + ";"
                End If
                If loDbDataReader("NomeParceiro") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("NomeParceiro") + ";"
                End If
                If loDbDataReader("CNPJParceiro") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("CNPJParceiro") + ";"
                End If
                If loDbDataReader("NumeroNotaFiscal") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("NumeroNotaFiscal")) + ";"
                End If
                If loDbDataReader("DataEmissaoNotaFiscal") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("DataEmissaoNotaFiscal")) + ";"
                End If
                If loDbDataReader("NumeroContaAPagarFornecedor") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("NumeroContaAPagarFornecedor")) + ";"
                End If
                If loDbDataReader("NumeroContaAReceber") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("NumeroContaAReceber")) + ";"
                End If
                If loDbDataReader("ValorConta") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("ValorConta")) + ";"
                End If
                If loDbDataReader("DataPagamento") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("DataPagamento")) + ";"
                End If
                If loDbDataReader("DataConciliacao") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + loDbDataReader("DataConciliacao") + ";"
                End If
                If loDbDataReader("ValorLancamento") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("ValorLancamento")) + ";"
                End If
                If loDbDataReader("ValorSaldo") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("ValorSaldo")) + ";"
                End If
                If loDbDataReader("DesTipoDocumento") Is System.DBNull.Value Then
                    lsResultado = lsResultado + " ;"
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("DesTipoDocumento")) + ";"
                End If
                If loDbDataReader("DesDespesa") Is System.DBNull.Value Then
                    ' The last column ends the line with vbCrLf instead of a separator, so each
                    ' row has 21 semicolons.
                    lsResultado = lsResultado + " " + vbCrLf
                Else
                    lsResultado = lsResultado + Convert.ToString(loDbDataReader("DesDespesa")) + vbCrLf
                End If

            End While
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not (loDbDataReader Is Nothing) Then
                loDbDataReader.Close()
            End If
        End Try
        ' As with ConsultarEstoqueCST, the return type is undeclared, so the string is returned as
        ' Object.
        Return lsResultado
    End Function

End Class
