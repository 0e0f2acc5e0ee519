Imports BriviLio.Valor.Comum

Public Class ImportacaoXMLItemBP

#Region " Construtores "

    ''' <summary>
    ''' Construtor padrão 
    ''' inicializa o BDados 
    ''' </summary>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ImportacaoXMLItemBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Banco
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Banco)
            Case Enumerador.ModuloSistema.ImportacaoNfe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportacaoNfe)
            Case Enumerador.ModuloSistema.NFSe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe)
            Case Enumerador.ModuloSistema.Posto
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Posto)
            Case Enumerador.ModuloSistema.Rural
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Rural)
            Case Enumerador.ModuloSistema.Nfce
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Nfce)

            Case Enumerador.ModuloSistema.ImportacaoXML
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportacaoXML)
            Case Enumerador.ModuloSistema.CTE
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTE)
            Case Enumerador.ModuloSistema.ImportacaoOFX
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportacaoOFX)
            Case Enumerador.ModuloSistema.ContasPagarReceber
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ContasPagarReceber)
            Case Enumerador.ModuloSistema.Geco
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Geco)

        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor recebendo o banco de dados 
    ''' </summary>
    ''' <param name="BDados">objeto do tipo BancoDeDados</param>
    ''' <remarks>Versão 0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

#Region " BDados "

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' propriedade para armazenar o objeto de banco de dados
    ''' </summary>
    ''' <value>valor do tipo BancoDeDados</value>
    ''' <returns>valor do tipo BancoDeDados</returns>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

#End Region

#Region " usuarioVO "

    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    ''' <summary>
    ''' usuário que está utilizando o sistema
    ''' </summary>
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#End Region

#Region " Eventos "

#Region " AndamentoImportacaoXML "

    Public Event AndamentoImportacaoXMLItem(ByVal DsAndamento As String)

#End Region

#End Region

#Region " Métodos "

#Region " Consultar "

    ''' <summary>
    ''' Realiza a consulta de ImportacaoXMLItem no banco de dados retornando uma lista com o resultado da Consulta
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">parametro de pesquisa do tipo Int32</param>
    ''' <param name="DsChaveNfe">parametro de pesquisa do tipo String</param>
    ''' <returns>Lista do tipo ImportacaoXMLItemBO com o resultado da consulta</returns>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdProdutoFornecedor As String = "", Optional ByVal DsChaveNfe As String = "", Optional ByVal NoItem As Int32 = 0) As List(Of ImportacaoXMLItemBO)

        Dim dao As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO
        Dim arImportacaoXMLItemBO As New List(Of ImportacaoXMLItemBO)

        Try
            'Abrir Conexão
            Me.BDados.AbrirConexao()
            'obtendo o usuario logado
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executar a Consulta
            dr = dao._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdProdutoFornecedor, DsChaveNfe, NoItem)

            'Percorrer o resultado
            While dr.Read()
                'Criar o objeto de negócio de ImportacaoXMLItem
                ImportacaoXMLItemBO = New ImportacaoXMLItemBO(Me.BDados)
                'Carregar ImportacaoXMLItem na coleção de resultado
                With ImportacaoXMLItemBO
                    If dr.Item("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = CInt(dr.Item("Cd_Cfop")) Else .CdCfop = Nothing
                    If dr.Item("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = CInt(dr.Item("Cd_Operacao")) Else .CdOperacao = Nothing
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(dr.Item("Cd_Produto")) Else .CdProduto = Nothing
                    If Not (dr.Item("Nm_Produto")) Is DBNull.Value Then .NmProdutoCadastro = CStr(dr.Item("Nm_Produto")) Else .NmProdutoCadastro = String.Empty
                    If Not (dr.Item("Cd_ProdutoFornecedor")) Is DBNull.Value Then .CdProdutoFornecedor = CStr(dr.Item("Cd_ProdutoFornecedor")) Else .CdProdutoFornecedor = String.Empty
                    If Not (dr.Item("Ds_ChaveNfe")) Is DBNull.Value Then .DsChaveNfe = CStr(dr.Item("Ds_ChaveNfe")) Else .DsChaveNfe = String.Empty
                    If Not (dr.Item("Ic_Sincronizado")) Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr.Item("No_Item") IsNot DBNull.Value Then .NoItem = CInt(dr.Item("No_Item")) Else .NoItem = Nothing
                    'Propriedade do item da nfe
                    If dr.Item("Tx_Conversao") IsNot DBNull.Value Then .TxConversao = CDec(dr.Item("Tx_Conversao")) Else .TxConversao = Nothing
                    If dr.Item("Tx_Icms") IsNot DBNull.Value Then .TxIcms = CDec(dr.Item("Tx_Icms")) Else .TxIcms = Nothing
                    If dr.Item("Vl_BCIcms") IsNot DBNull.Value Then .VlBCIcms = CDec(dr.Item("Vl_BCIcms")) Else .VlBCIcms = Nothing
                    If dr.Item("Vl_PrecoVenda") IsNot DBNull.Value Then .VlPrecoVenda = CDec(dr.Item("Vl_PrecoVenda")) Else .VlPrecoVenda = Nothing
                    If Not (dr.Item("No_CheckSum")) Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With

                'Adicionar a coleção de retorno
                arImportacaoXMLItemBO.Add(ImportacaoXMLItemBO)
            End While

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            'Fechar Conexão
            Me.BDados.FecharConexao()
            '[sempre fechar conexão]
            'Fechar o DataReader se estiver aberto
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return arImportacaoXMLItemBO
    End Function

    ''' <summary>
    ''' retorna uma lista de ImportacaoXMLItem baseado nos parametros recebidos
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">parametro recebido para ralizar a pesquisa do tipo Int32</param>
    ''' <param name="CdProduto">parametro recebido para ralizar a pesquisa do tipo Int32</param>
    ''' <returns>Lista do tipo ImportacaoXMLItem</returns>
    ''' <remarks>
    ''' Sistema: Resource
    ''' Data de Criação: 04/03/2010
    ''' </remarks>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal CdProduto As Int32 = 0, Optional ByVal CdProdutoFornecedor As String = "", Optional ByVal DsChaveNfe As String = "", Optional ByVal NoItem As Int32 = 0) As List(Of ImportacaoXMLItemBO)

        Dim dao As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO
        Dim arImportacaoXMLItemBO As New List(Of ImportacaoXMLItemBO)

        Try
            'obtendo o usuario logado
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executar a Consulta
            dr = dao._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, CdProdutoFornecedor, DsChaveNfe, NoItem)

            'Percorrer o resultado
            While dr.Read()
                'Criar o objeto de negócio de ImportacaoXMLItem
                ImportacaoXMLItemBO = New ImportacaoXMLItemBO(Me.BDados)
                'Carregar ImportacaoXMLItem na coleção de resultado
                With ImportacaoXMLItemBO
                    If dr.Item("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = CInt(dr.Item("Cd_Cfop")) Else .CdCfop = Nothing
                    If dr.Item("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = CInt(dr.Item("Cd_Operacao")) Else .CdOperacao = Nothing
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(dr.Item("Cd_Produto")) Else .CdProduto = Nothing
                    If Not (dr.Item("Nm_Produto")) Is DBNull.Value Then .NmProdutoCadastro = CStr(dr.Item("Nm_Produto")) Else .NmProdutoCadastro = String.Empty
                    If Not (dr.Item("Cd_ProdutoFornecedor")) Is DBNull.Value Then .CdProdutoFornecedor = CStr(dr.Item("Cd_ProdutoFornecedor")) Else .CdProdutoFornecedor = String.Empty
                    If Not (dr.Item("Ds_ChaveNfe")) Is DBNull.Value Then .DsChaveNfe = CStr(dr.Item("Ds_ChaveNfe")) Else .DsChaveNfe = String.Empty
                    If Not (dr.Item("Ic_Sincronizado")) Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr.Item("No_Item") IsNot DBNull.Value Then .NoItem = CInt(dr.Item("No_Item")) Else .NoItem = Nothing
                    'Propriedade do item da nfe
                    If dr.Item("Tx_Conversao") IsNot DBNull.Value Then .TxConversao = CDec(dr.Item("Tx_Conversao")) Else .TxConversao = Nothing
                    If dr.Item("Tx_Icms") IsNot DBNull.Value Then .TxIcms = CDec(dr.Item("Tx_Icms")) Else .TxIcms = Nothing
                    If dr.Item("Vl_BCIcms") IsNot DBNull.Value Then .VlBCIcms = CDec(dr.Item("Vl_BCIcms")) Else .VlBCIcms = Nothing
                    If dr.Item("Vl_PrecoVenda") IsNot DBNull.Value Then .VlPrecoVenda = CDec(dr.Item("Vl_PrecoVenda")) Else .VlPrecoVenda = Nothing
                    If Not (dr.Item("No_CheckSum")) Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With

                'Adicionar a coleção de retorno
                arImportacaoXMLItemBO.Add(ImportacaoXMLItemBO)
            End While

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            'Fechar o DataReader se estiver aberto
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return arImportacaoXMLItemBO
    End Function

#End Region

#Region " Obter "

    ''' <summary>
    ''' Retorna um ImportacaoXMLItemBO populado com os dados disponíveis no banco de dados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">parametro de pesquisa do tipo Int32</param>
    ''' <param name="DsChaveNfe">parametro de pesquisa do tipo String</param>
    ''' <returns>Valor do tipo ImportacaoXMLItemBO</returns>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As ImportacaoXMLItemBO

        If CdPessoaUsuaria = Nothing And DsChaveNfe = String.Empty And NoItem = Nothing Then
            Throw New Exception("Erro na consulta da ImportacaoXMLItem, não foi informado o código para pesquisa")
        End If

        Dim dao As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL
        Dim dr As Common.DbDataReader
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO = Nothing

        Try
            'Abrir Conexão
            Me.BDados.AbrirConexao()
            'obtendo o usuario logado
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executar a Consulta
            dr = dao._obter(Me.BDados, CdPessoaUsuaria, DsChaveNfe, NoItem)

            'Verificar se retornou resultados
            If dr.Read = True Then

                'Popular ImportacaoXMLItemBO com os dados obtidos
                ImportacaoXMLItemBO = New ImportacaoXMLItemBO(Me.BDados)

                'Carregar a ImportacaoXMLItem na coleção de resultado
                With ImportacaoXMLItemBO
                    If dr.Item("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = CInt(dr.Item("Cd_Cfop")) Else .CdCfop = Nothing
                    If dr.Item("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = CInt(dr.Item("Cd_Operacao")) Else .CdOperacao = Nothing
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(dr.Item("Cd_Produto")) Else .CdProduto = Nothing
                    If Not (dr.Item("Nm_Produto")) Is DBNull.Value Then .NmProdutoCadastro = CStr(dr.Item("Nm_Produto")) Else .NmProdutoCadastro = String.Empty
                    If Not (dr.Item("Cd_ProdutoFornecedor")) Is DBNull.Value Then .CdProdutoFornecedor = CStr(dr.Item("Cd_ProdutoFornecedor")) Else .CdProdutoFornecedor = String.Empty
                    If Not (dr.Item("Ds_ChaveNfe")) Is DBNull.Value Then .DsChaveNfe = CStr(dr.Item("Ds_ChaveNfe")) Else .DsChaveNfe = String.Empty
                    If Not (dr.Item("Ic_Sincronizado")) Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr.Item("No_Item") IsNot DBNull.Value Then .NoItem = CInt(dr.Item("No_Item")) Else .NoItem = Nothing
                    'Propriedade do item da nfe
                    If dr.Item("Tx_Conversao") IsNot DBNull.Value Then .TxConversao = CDec(dr.Item("Tx_Conversao")) Else .TxConversao = Nothing
                    If dr.Item("Tx_Icms") IsNot DBNull.Value Then .TxIcms = CDec(dr.Item("Tx_Icms")) Else .TxIcms = Nothing
                    If dr.Item("Vl_BCIcms") IsNot DBNull.Value Then .VlBCIcms = CDec(dr.Item("Vl_BCIcms")) Else .VlBCIcms = Nothing
                    If dr.Item("Vl_PrecoVenda") IsNot DBNull.Value Then .VlPrecoVenda = CDec(dr.Item("Vl_PrecoVenda")) Else .VlPrecoVenda = Nothing
                    If Not (dr.Item("No_CheckSum")) Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            'Fechar Conexão
            Me.BDados.FecharConexao()
            '[sempre fechar conexão]
            'Fechar o DataReader se estiver aberto
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return ImportacaoXMLItemBO
    End Function

    ''' <summary>
    ''' Retorna um ImportacaoXMLItemBO populado com os dados disponíveis no banco de dados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">parametro de pesquisa do tipo Int32</param>
    ''' <param name="DsChaveNfe">parametro de pesquisa do tipo String</param>
    ''' <returns>Valor do tipo ImportacaoXMLItemBO</returns>
    ''' <remarks>
    ''' Sistema: NFE - XML
    ''' Data de Criação: 05/03/2010
    ''' </remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef DsChaveNfe As String, ByRef NoItem As Int32) As ImportacaoXMLItemBO

        If CdPessoaUsuaria = Nothing And DsChaveNfe = String.Empty And NoItem = Nothing Then
            Throw New Exception("Erro na consulta da ImportacaoXMLItem, não foi informado o código para pesquisa")
        End If

        Dim dao As IImportacaoXMLItemDAL = FabricaDeDados.FabricarImportacaoXMLItemDAL
        Dim dr As Common.DbDataReader
        Dim ImportacaoXMLItemBO As ImportacaoXMLItemBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Executar a Consulta
            dr = dao._obter(Me.BDados, CdPessoaUsuaria, DsChaveNfe, NoItem)

            'Verificar se retornou resultados
            If dr.Read = True Then

                'Popular ImportacaoXMLItemBO com os dados obtidos
                ImportacaoXMLItemBO = New ImportacaoXMLItemBO(Me.BDados)

                'Carregar a ImportacaoXMLItem na coleção de resultado
                With ImportacaoXMLItemBO
                    If dr.Item("Cd_Cfop") IsNot DBNull.Value Then .CdCfop = CInt(dr.Item("Cd_Cfop")) Else .CdCfop = Nothing
                    If dr.Item("Cd_Operacao") IsNot DBNull.Value Then .CdOperacao = CInt(dr.Item("Cd_Operacao")) Else .CdOperacao = Nothing
                    If dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If dr.Item("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(dr.Item("Cd_Produto")) Else .CdProduto = Nothing
                    If Not (dr.Item("Nm_Produto")) Is DBNull.Value Then .NmProdutoCadastro = CStr(dr.Item("Nm_Produto")) Else .NmProdutoCadastro = String.Empty
                    If Not (dr.Item("Cd_ProdutoFornecedor")) Is DBNull.Value Then .CdProdutoFornecedor = CStr(dr.Item("Cd_ProdutoFornecedor")) Else .CdProdutoFornecedor = String.Empty
                    If Not (dr.Item("Ds_ChaveNfe")) Is DBNull.Value Then .DsChaveNfe = CStr(dr.Item("Ds_ChaveNfe")) Else .DsChaveNfe = String.Empty
                    If Not (dr.Item("Ic_Sincronizado")) Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr.Item("No_Item") IsNot DBNull.Value Then .NoItem = CInt(dr.Item("No_Item")) Else .NoItem = Nothing
                    'Propriedade do item da nfe
                    If dr.Item("Tx_Conversao") IsNot DBNull.Value Then .TxConversao = CDec(dr.Item("Tx_Conversao")) Else .TxConversao = Nothing
                    If dr.Item("Tx_Icms") IsNot DBNull.Value Then .TxIcms = CDec(dr.Item("Tx_Icms")) Else .TxIcms = Nothing
                    If dr.Item("Vl_BCIcms") IsNot DBNull.Value Then .VlBCIcms = CDec(dr.Item("Vl_BCIcms")) Else .VlBCIcms = Nothing
                    If dr.Item("Vl_PrecoVenda") IsNot DBNull.Value Then .VlPrecoVenda = CDec(dr.Item("Vl_PrecoVenda")) Else .VlPrecoVenda = Nothing
                    If Not (dr.Item("No_CheckSum")) Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            'Fechar o DataReader se estiver aberto
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return ImportacaoXMLItemBO
    End Function

#End Region

#Region " Salvar "

#Region " Salvar Coleção "

    ''' <summary>
    ''' Salva uma coleção de ImportacaoXMLItem no banco de dados 
    ''' [Obs.: Todas as ImportacaoXMLItens serão salvas na mesma transação via rollback]
    ''' </summary>
    ''' <param name="ImportacaoXMLItemBO">Coleção de ImportacaoXMLItens a serem salvas</param>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Sub Salvar(ByRef ImportacaoXMLItemBO As List(Of ImportacaoXMLItemBO))

        Try
            '.: Abrir conexao
            Me.BDados.AbrirConexao()
            'Verificar a permissão do Solicitante para incluir ImportacaoXMLItens
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            'Executar a transação para a inclusão das ImportacaoXMLItens
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                '.: Abrir conexao
                Me.BDados.AbrirConexao()

                'Inserir cada ImportacaoXMLItem
                For Each moImportacaoXMLItem As ImportacaoXMLItemBO In ImportacaoXMLItemBO
                    If moImportacaoXMLItem.FoiAtualizado Then
                        moImportacaoXMLItem.DefinirBDados(Me.BDados)
                        moImportacaoXMLItem._salvar()
                    End If
                Next

                'Completar a transação
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Salvar Entidade "

    ''' <summary>
    ''' Salva uma entidade de ImportacaoXMLItem no banco de dados
    ''' [Obs.: se o código de ImportacaoXMLItem for 0 deverá ser criada,
    ''' senão algum de seus atributos foi atualizado]
    ''' </summary>
    ''' <param name="ImportacaoXMLItemBO">Entidade de ImportacaoXMLItem a ser salva</param>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Sub Salvar(ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO)

        Try
            '.: Abrir conexao
            Me.BDados.AbrirConexao()
            'Verificar a permissão do Solicitante para incluir ImportacaoXMLItens
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()
            'Executar a transação para a inclusão das ImportacaoXMLItens
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                '.: Abrir conexao
                Me.BDados.AbrirConexao()

                ImportacaoXMLItemBO.DefinirBDados(Me.BDados)

                ImportacaoXMLItemBO._salvar()

                'Completar a transação
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region " Novo "

    ''' <summary>
    ''' Cria uma nova instância de ImportacaoXMLItem
    ''' </summary>
    ''' <returns>Valor do tipo ImportacaoXMLItem</returns>
    ''' <remarks>
    ''' Sistema: NFE - XML
    ''' Data de Criação: 26/02/2010
    ''' </remarks>
    Public Function Novo() As ImportacaoXMLItemBO
        Try
            Me.BDados.AbrirConexao()
            'verificar se pode ter acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ImportacaoXMLItemBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region " Incluir "

    ''' <summary>
    ''' Persiste uma entidade de ImportacaoXMLItemBO no banco de dados
    ''' </summary>
    ''' <param name="ImportacaoXMLItem">Objeto de ImportacaoXMLItem a ser inserido</param>
    ''' <remarks>
    ''' Sistema: NFE - XML
    ''' Data de Criação: 26/02/2010
    ''' </remarks>
    Public Function Incluir(ByRef ImportacaoXMLItem As ImportacaoXMLItemBO) As Int32
        Try

            Me.BDados.AbrirConexao()
            'verificar se pode ter acesso
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ImportacaoXMLItem.DefinirBDados(Me.BDados)
            Return ImportacaoXMLItem._incluir()

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Alterar "

    Public Sub Alterar(ByRef ImportacaoXMLItem As ImportacaoXMLItemBO)
        Try

            Me.BDados.AbrirConexao()
            'verificar se pode ter acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ImportacaoXMLItem.DefinirBDados(Me.BDados)
            ImportacaoXMLItem._alterar()

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Excluir "

#Region " Excluir Coleção "

    ''' <summary>
    ''' exclui no banco de dados os objetos ImportacaoXMLItemBO
    ''' </summary>
    ''' <param name="ImportacaoXMLItemBO">coleção de objetos ImportacaoXMLItemBO que será excluída</param>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Sub Excluir(ByRef ImportacaoXMLItemBO As List(Of ImportacaoXMLItemBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            '.: Abrir conexao
            Me.BDados.AbrirConexao()

            'Verificar a permissão do Solicitante para excluir os itens
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            'Executar a transação para a exclusão dos itens
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                '.: Abrir conexao
                Me.BDados.AbrirConexao()

                'Excluir cada item
                For Each moImportacaoXMLItem As ImportacaoXMLItemBO In ImportacaoXMLItemBO
                    moImportacaoXMLItem.DefinirBDados(Me.BDados)
                    moImportacaoXMLItem._excluir()
                Next
                'Completar a transação
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region " Excluir Entidade "

    ''' <summary>
    ''' Exclui no banco de dados um objeto ImportacaoXMLItem
    ''' </summary>
    ''' <param name="ImportacaoXMLItemBO">objeto de ImportacaoXMLItem a ser excluído</param>
    ''' <param name="IcSincronizando">indica se o usuario está sincronizando (true ou false)</param>
    ''' <remarks>0.0.0.2639
    ''' 06/07/2009
    ''' versão: 0.0.0.2639
    ''' </remarks>
    Public Sub Excluir(ByRef ImportacaoXMLItemBO As ImportacaoXMLItemBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            '.: Abrir conexao
            Me.BDados.AbrirConexao()

            'Verificar a permissão do Solicitante para excluir o item
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            'Executar a transação para a exclusão do item
            Using ts As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                '.: Abrir conexao
                Me.BDados.AbrirConexao()
                ImportacaoXMLItemBO.DefinirBDados(Me.BDados)

                ImportacaoXMLItemBO._excluir()

                'Completar a transação
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex 'repassar erro
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

#End Region

#End Region

#Region " AcessoPermitido "

    ''' <summary>
    ''' Retornar se o método tem acesso concedido
    ''' </summary>
    ''' <param name="dsMetodo">Informar o método que será utilizado</param>
    ''' <returns>booleano</returns>
    ''' <remarks>Documentação
    ''' Sistema: Resource
    ''' Data de Criação: 27/08/2008
    ''' </remarks>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim lbRetorno As Boolean = False
        Dim loUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                lbRetorno = True

            Case "Incluir"
                lbRetorno = True

            Case "Alterar"
                lbRetorno = True

            Case "Excluir"
                lbRetorno = True

            Case "Imprimir"
                lbRetorno = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return lbRetorno
    End Function

#End Region

#End Region

End Class
