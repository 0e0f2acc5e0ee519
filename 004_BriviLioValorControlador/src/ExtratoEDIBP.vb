Imports System.Transactions

Public Class ExtratoEDIBP

#Region "RECUPERANDO OBJETOS DE DOMINIO USUARIO/AUTENTICAÇAO"

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Recupera o banco de dados. Isso possibilita acesso as procedures do .NET, pois o relacionamento se da entre o Banco e o .NET
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Recupera o usuario logado no sistema
    ''' </summary>
    Public ReadOnly Property UsuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

    Public Sub New(ByVal UsuarioVO As Comum.UsuarioVO)
        ' The database is chosen by the user's NmControlador, so UsuarioVO must not be
        ' Nothing.
        _BDados = FabricaDeDados.BancoDeDadosBriviLio(UsuarioVO.NmControlador)
        _usuarioVO = UsuarioVO
        _dal = New ExtratoEDIDAL
    End Sub

#Region "VALIDACAO ACESSO"

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim liberado As Boolean = False
        Dim oUsuarioBO As UsuarioBO
        Dim oGrupoUsuarioBO As GrupoUsuarioBO

        ' The user and group lookups run before the name check, so a failing lookup throws
        ' even for an allowed method.
        oUsuarioBO = Contexto._obterUsuario(BDados, _usuarioVO)
        oGrupoUsuarioBO = Contexto._obterGrupoUsuario(BDados, oUsuarioBO.IdGrupoUsuario)

        ' None of the listed method names ever returns False. Any other name throws instead of
        ' being denied.
        Select Case dsMetodo
            Case "Consultar"
                liberado = True
            Case "Incluir"
                liberado = True
            Case "Alterar"
                liberado = True
            Case "Excluir"
                liberado = True
            Case "Imprimir"
                liberado = True
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select

        Return liberado
    End Function

#End Region

    Private _dal As ExtratoEDIDAL
    Public Property Dal As ExtratoEDIDAL
        Get
            Return _dal
        End Get
        Set(value As ExtratoEDIDAL)
            _dal = value
        End Set
    End Property

    ''' <summary>
    ''' Método que converte a parcela no padrão do Resumo de Venda EDI
    ''' </summary>
    Private Sub ConverteParcelasEmResumodeVenda(ByVal ListParcelaComprovanteDeVendaEDIBO As List(Of ExtratoEDIBOParcelaEDIBO),
                                                ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO,
                                                ByRef ResumoDeVendaEDIBOConvert As ExtratoEDIBOResumoEDIBO,
                                                ByVal oParcela As ExtratoEDIBOParcelaEDIBO,
                                                ByVal PrimeiraParcela As Boolean)

        With ResumoDeVendaEDIBOConvert
            ' Key layout is estabelecimento, then parcela padded to 3 digits, then summary
            ' type padded to 3 digits, then summary number. For example, 1234, 2, 1 and 567
            ' give "1234002001567", so each parcela of a sale gets its own key.
            .DsIdentificadorUnico = ArquivoEDIBO.NoEstabelecimento.ToString() & oParcela.NoParcela.ToString("000") & .NoTipoResumoVenda.ToString("000") & .NoResumoDeVenda
            .DtCredito = oParcela.DtCreditoParcela
            .VlBruto = oParcela.VlParcela
            .VlLiquido = oParcela.VlLiquido
            .VlDesconto = oParcela.VlDesconto
            .NoParcela = oParcela.NoParcela
        End With
    End Sub

    ''' <summary>
    ''' Faz a exclusão do extrato para que posteriormente seja salvo novamente 
    ''' </summary>
    ''' <param name="IdAdministradoraCartao"></param>
    ''' <param name="NoEstabelecimento"></param>
    ''' <param name="NoArquivoEDI"></param>
    Public Sub ExcluirArquivosEDI(ByVal IdAdministradoraCartao As Integer,
                                  ByVal NoEstabelecimento As Integer,
                                  ByVal NoArquivoEDI As Integer)
        Dim DalArquivo As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Try
            ' RequiresNew keeps this delete out of any transaction the caller holds. If
            ' _excluirAquivosEDI throws, Complete is never reached and disposing the scope
            ' aborts the transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened inside the scope, after the transaction starts.
                BDados.AbrirConexao()
                DalArquivo._excluirAquivosEDI(BDados, IdAdministradoraCartao, NoEstabelecimento, NoArquivoEDI)
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Realiza a gravação do extrado EDI
    ''' </summary>
    ''' <param name="ArquivoEDIBO"></param>
    Public Sub SalvarExtratoEDI(ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)
        ' This local Dal shadows the Dal property inside this method. The _incluir helpers
        ' still use the _dal field set in the constructor.
        Dim Dal As New ExtratoEDIDAL
        Try
            'verifico se tenho algum registro a ser gravado no EDI
            If ArquivoEDIBO.ExisteMovimentoArquivo Then
                BDados.AbrirConexao()
                ' The file gets its Id first because summaries, receipts and adjustments are
                ' all inserted with a reference to ArquivoEDIBO.
                _incluirArquivoEDI(ArquivoEDIBO)

                For Each ResumodeVenda As ExtratoEDIBOResumoEDIBO In ArquivoEDIBO.LstResumoDeVendaEDI
                    'grava o resumo de venda independente da quantidade de parcelas
                    _incluirResumoDeVendaEDI(ArquivoEDIBO, ResumodeVenda)
                    'Grava o comprovante de venda e o ajuste para todas as parcelas, quando existirem
                    If ResumodeVenda.IdResumoDeVenda > 0 Then
                        'Grava o comprovante de venda para todas as parcelas do resumo de venda EDI
                        For Each Comprovante As ExtratoEDIBOComprovanteEDIBO In ResumodeVenda.LstComprovanteEDIBO
                            _incluirComprovanteDeVendaEDI(ArquivoEDIBO, ResumodeVenda, Comprovante)
                        Next

                        'Grava os ajustes do extrato de vendas também para todas as parcelas, quando existirem
                        For Each ajuste As ExtratoEDIBOAjusteEDIBO In ResumodeVenda.LstAjusteEDIBO
                            _incluirAjusteEDI(ArquivoEDIBO, ResumodeVenda, ajuste)
                        Next
                    End If
                Next

                ' The end time is set after every child insert, and the file row is then
                ' updated with it.
                ArquivoEDIBO.HrFinalImportacao = DateTime.Now

                Dal._atualizarArquivoEDI(BDados, ArquivoEDIBO)

                'Gera os comprovantes de vendas
                Dal._GerarComprovantesGeradosDeVendas(BDados, ArquivoEDIBO)

                ' The critiques are read only after the generated receipts exist, and the list
                ' is replaced with the result.
                If ArquivoEDIBO.ListCriticas IsNot Nothing Then
                    ArquivoEDIBO.ListCriticas.Clear()
                End If
                ArquivoEDIBO.ListCriticas = Dal._ExecutaCriticas(BDados, ArquivoEDIBO)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Método que faz a importção do Arquivo EDI do SITEF
    ''' </summary>
    ''' <param name="ListExtratoSitef"></param>
    Public Sub SalvarExtratoTEF(ByRef ListExtratoSitef As List(Of ExtratoEDIBOExtratoTEFBO))
        Dim Dal As New ExtratoEDIDAL
        Try
            BDados.AbrirConexao()
            For Each extrato In ListExtratoSitef
                ' A duplicate is still inserted, only flagged with IcDuplicado. Rows inserted
                ' earlier in this same loop are already in the database when later rows are
                ' checked.
                If _verificaSeRegistroExiste(extrato.DtTransacao, extrato.DsLoja, extrato.NoTransacaoTefHouse) Then
                    extrato.IcDuplicado = True
                End If
                _incluirExtrataSITEF(extrato)
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Realiza a associação de resumo de venda com o recebimento
    ''' </summary>
    Public Sub AssociarRecebimentoAVenda()
        Dim DalArquivo As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Try
            BDados.AbrirConexao()
            DalArquivo._AssociarRecebimentoAVenda(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region "PARCELAMENTOS"
    ''' <summary>
    '''  Transformação do resumo de vendas para as parcelas 
    ''' </summary>
    ''' <param name="oArquivoEDIBO"></param>
    Public Sub ProcessarParcelamentos(ByRef oArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)
        Dim i As Integer
        Dim oExtratoEDIBOResumo As ExtratoEDIBOResumoEDIBO
        Dim vlRejeitado As Decimal
        Dim primeiraParcela As Boolean
        Dim Primeiroloop As Boolean
        ' The For upper bound is evaluated once at entry, so summaries added during the loop
        ' beyond the starting count are not visited again.
        For i = 0 To oArquivoEDIBO.LstResumoDeVendaEDI.Count - 1
            oExtratoEDIBOResumo = oArquivoEDIBO.LstResumoDeVendaEDI(i)
            vlRejeitado = If(oExtratoEDIBOResumo Is Nothing, 0D, oExtratoEDIBOResumo.VlRejeitado)
            primeiraParcela = True
            Primeiroloop = True
            If oExtratoEDIBOResumo.LstParcelaEDIBO.Count > 0 Then
                ' The parcelas are ordered by NoParcela so the "first" parcela, which the
                ' original list entry depends on, is always the lowest-numbered one.
                For Each oParcela As ExtratoEDIBOParcelaEDIBO In (From Nro In oExtratoEDIBOResumo.LstParcelaEDIBO Order By Nro.NoParcela Select Nro).ToList
                    primeiraParcela = True
                    ' From the second instalment on, a copy of the summary (and of its receipts) takes its values.
                    If Not Primeiroloop Then oArquivoEDIBO.LstResumoDeVendaEDI(i).ClonarObjeto(oExtratoEDIBOResumo)
                    ConverteParcelasEmResumodeVenda(oExtratoEDIBOResumo.LstParcelaEDIBO, oArquivoEDIBO, oExtratoEDIBOResumo, oParcela, primeiraParcela)
                    'Atribuindo a quantidade de parcelas
                    oExtratoEDIBOResumo.QtParcela = oExtratoEDIBOResumo.LstParcelaEDIBO.Count
                    'Utiliza o truncate devido ao 0.01 para 3 parcelas resultar 0.04 e isso destrata as diferenças de descontos e valit para os comprovantes
                    oExtratoEDIBOResumo.VlRejeitado = Math.Truncate(vlRejeitado * 100 / oExtratoEDIBOResumo.LstParcelaEDIBO.Count) / 100
                    'quando faço divisao ele não permite um número exato e isso gera erro de arredondamento derivdo ao truncate que queremos utilizar 
                    For Each oComprovante As ExtratoEDIBOComprovanteEDIBO In oExtratoEDIBOResumo.LstComprovanteEDIBO
                        ' Each receipt gets the summary value divided by the receipt count,
                        ' cut (not rounded) to cents. For example, 100.00 over 3 receipts
                        ' gives Truncate(10000 / 3) / 100 = 33.33, and 33.33 * 3 = 99.99, so
                        ' 0.01 is left over.
                        oComprovante.VlDesconto = Math.Truncate(oExtratoEDIBOResumo.VlDesconto * 100 / oExtratoEDIBOResumo.LstComprovanteEDIBO.Count) / 100
                        oComprovante.VlComprovanteVenda = Math.Truncate(oExtratoEDIBOResumo.VlBruto * 100 / oExtratoEDIBOResumo.LstComprovanteEDIBO.Count) / 100
                        oComprovante.VlLiquido = Math.Truncate(oExtratoEDIBOResumo.VlLiquido * 100 / oExtratoEDIBOResumo.LstComprovanteEDIBO.Count) / 100
                        'Aqui Realizo a distribuiçao dos centavos perdidos nos valores referente a divisão para o primeiro comprovante de cada parcela
                        If primeiraParcela Then
                            primeiraParcela = False
                            If oComprovante.VlDesconto * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count <> oExtratoEDIBOResumo.VlDesconto Then
                                oComprovante.VlDesconto += oExtratoEDIBOResumo.VlDesconto - oComprovante.VlDesconto * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count
                            End If
                            If oComprovante.VlComprovanteVenda * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count <> oExtratoEDIBOResumo.VlBruto Then
                                oComprovante.VlComprovanteVenda += oExtratoEDIBOResumo.VlBruto - oComprovante.VlComprovanteVenda * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count
                            End If
                            If oComprovante.VlLiquido * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count <> oExtratoEDIBOResumo.VlLiquido Then
                                oComprovante.VlLiquido += oExtratoEDIBOResumo.VlLiquido - oComprovante.VlLiquido * oExtratoEDIBOResumo.LstComprovanteEDIBO.Count
                            End If
                            If oExtratoEDIBOResumo.VlRejeitado * oExtratoEDIBOResumo.LstParcelaEDIBO.Count <> vlRejeitado Then
                                oExtratoEDIBOResumo.VlRejeitado += vlRejeitado - oExtratoEDIBOResumo.VlRejeitado * oExtratoEDIBOResumo.LstParcelaEDIBO.Count
                            End If
                        End If
                    Next
                    'Adiciono a lista para Parcelamentos, entretando ele só será adicionado a partir da segunda iteração
                    If Not Primeiroloop Then oArquivoEDIBO.AdicionaResumo(oExtratoEDIBOResumo)
                    If Primeiroloop Then Primeiroloop = False
                Next
            End If
        Next
    End Sub
#End Region

#Region "MANUTENCAO DO EXTRATO"
    ''' <summary>
    ''' Método que exclui todos os registros com mais de 180 dias
    ''' </summary>
    Public Sub ExcluirRegistrosComMaisDe180Dias()
        Dim DalArquivo As IArquivoEDIDAL = FabricaDeDados.FabricarArquivoEDIDAL
        Try
            BDados.AbrirConexao()
            DalArquivo._excluirRegistrosComMaisDe180Dias(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "INCLUIR OBJETOS"
    ''' <summary>
    ''' Busca o próximo Id e inclui o arquivo EDI
    ''' </summary>
    ''' <param name="ArquivoEDIBO"></param>
    Private Sub _incluirArquivoEDI(ByRef ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO)
        ' The Id is fetched before the insert so the object carries it when child records are
        ' written.
        ArquivoEDIBO.IdArquivoEDI = Dal._consultarIdentificadorArquivoEDI(BDados)
        Dal._incluirArquivoEDI(BDados, ArquivoEDIBO)
    End Sub

    ''' <summary>
    ''' Busca o próximo Id e inclui o resumo de venda EDI
    ''' </summary>
    ''' <param name="ArquivoEDIBO"></param>
    ''' <param name="ResumoDeVendaEDIBO"></param>
    Private Sub _incluirResumoDeVendaEDI(ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ByRef ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO)
        ' The Id is stored back on the summary, and SalvarExtratoEDI checks it before writing
        ' receipts and adjustments.
        ResumoDeVendaEDIBO.IdResumoDeVenda = Dal._consultarIdentificadorResumoDeVendaEDI(BDados)
        Dal._incluirResumoDeVendaEDI(BDados, ArquivoEDIBO, ResumoDeVendaEDIBO)
    End Sub

    ''' <summary>
    ''' Busca o próximo Id e inclui o comprovante de venda EDI
    ''' </summary>
    ''' <param name="ArquivoEDIBO"></param>
    ''' <param name="ResumoDeVendaEDIBO"></param>
    ''' <param name="ComprovanteEDIBO"></param>
    Private Sub _incluirComprovanteDeVendaEDI(ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ByVal ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO, ByRef ComprovanteEDIBO As ExtratoEDIBOComprovanteEDIBO)
        ComprovanteEDIBO.IdComprovanteVenda = Dal._consultarIdentificadorComprovanteDeVendaEDI(BDados)
        Dal._incluirComprovanteDeVendaEDI(BDados, ArquivoEDIBO, ResumoDeVendaEDIBO, ComprovanteEDIBO)
    End Sub

    ''' <summary>
    ''' Busca o próximo Id e inclui o ajuste EDI
    ''' </summary>
    ''' <param name="ArquivoEDIBO"></param>
    ''' <param name="ResumoDeVendaEDIBO"></param>
    ''' <param name="AjusteEDIBO"></param>
    Private Sub _incluirAjusteEDI(ByVal ArquivoEDIBO As ExtratoEDIBOArquivoEDIBO, ByVal ResumoDeVendaEDIBO As ExtratoEDIBOResumoEDIBO, ByRef AjusteEDIBO As ExtratoEDIBOAjusteEDIBO)
        AjusteEDIBO.IdAjusteEDI = Dal._consultarIdentificadorAjusteEDI(BDados)
        Dal._incluirAjusteEDI(BDados, ArquivoEDIBO, ResumoDeVendaEDIBO, AjusteEDIBO)
    End Sub

    ''' <summary>
    ''' Método que realiza a geração do Identificador e insere um registro no banco de dados
    ''' </summary>
    ''' <param name="ExtratoTEFBO"></param>
    Private Sub _incluirExtrataSITEF(ByVal ExtratoTEFBO As ExtratoEDIBOExtratoTEFBO)
        ' A new Id is taken for every TEF row, including rows flagged as duplicates.
        ExtratoTEFBO.IdExtratoTef = Dal._consultarIdentificadorExtratoTEF(BDados)
        Dal._incluirExtratoTEF(BDados, ExtratoTEFBO)
    End Sub

    ''' <summary>
    ''' Verifica se o registro existe dentro do banco
    ''' </summary>
    ''' <param name="DtTransacao"></param>
    ''' <param name="DsLoja"></param>
    ''' <param name="NoTransacaoTefHouse"></param>
    ''' <returns></returns>
    Private Function _verificaSeRegistroExiste(ByVal DtTransacao As Date, ByVal DsLoja As String, ByVal NoTransacaoTefHouse As Long) As Boolean
        Return Dal._verificaSeRegistroExiste(BDados, DtTransacao, DsLoja, NoTransacaoTefHouse)
    End Function

#End Region

End Class
