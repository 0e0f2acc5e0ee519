' Reads one outgoing invoice header from the database and maintains its items by reading, saving
' and deleting them. ObterNotaSaida opens the shared Me.BDados connection, checks the "Consultar"
' permission, and maps the first DAL row into a NotaSaidaBO, turning null columns into 0 or
' String.Empty. The item helpers bind each ItemNotaSaidaBO to that same Me.BDados before acting.
' The single-item save builds a fresh item, takes fiscal data from the product record unless the
' incoming item asks to keep its own, then inserts or updates it and settles any linked fuelling.
' The delete helpers load the matching items through _consultarItemNotaSaida, reload each one and
' delete it.
Imports System.Data.Common
Imports FirebirdSql.Data.FirebirdClient
Imports Npgsql

Partial Public Class NotaSaidaBP

    ''' <summary>
    ''' Obtém os dados de uma nota de saída
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Empresa</param>
    ''' <param name="CdTipoNF">Tipo de nota</param>
    ''' <param name="NoNota">Número da nota de saída</param>
    Public Function ObterNotaSaida(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoNF As Byte, ByRef NoNota As Integer) As NotaSaidaBO
        ' The three checks are joined with And, so the call is rejected only when all keys are
        ' zero; for example company 5, type 0, note 0 still goes through to the query.
        If CdPessoaUsuaria = 0 And CdTipoNF = 0 And NoNota = 0 Then Throw New Exception("Erro na consulta da NotaSaida, não foi informado o código para pesquisa")

        Dim notaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        ' The reader is declared before the Try so the Finally block can test it when _obter or
        ' the permission check throws before a reader exists.
        Dim dr As DbDataReader = Nothing
        Dim notaSaida As NotaSaidaBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            ' The permission check runs after the connection opens, so a refusal still passes
            ' through Finally and the connection is closed.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = notaSaidaDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            ' Only the first row is read; when no row matches, the function returns Nothing
            ' instead of an empty object.
            If dr.Read() Then
                Dim nota As New NotaSaidaBO(Me.BDados)

                With nota
                    ' Each nullable column falls back to 0 or String.Empty, so callers never
                    ' receive DBNull in these properties.
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then
                        .CdPessoa = CInt(dr("Cd_Pessoa"))
                    Else
                        .CdPessoa = 0
                    End If
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = CStr(dr("Nm_Pessoa"))
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not dr("Cd_Veiculo") Is DBNull.Value Then
                        .CdVeiculo = CStr(dr("Cd_Veiculo"))
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Not dr("No_Km") Is DBNull.Value Then
                        .NoKm = CInt(dr("No_Km"))
                    Else
                        .NoKm = 0
                    End If
                    If Not dr("Cd_Vendedor") Is DBNull.Value Then
                        .CdVendedor = CInt(dr("Cd_Vendedor"))
                    Else
                        .CdVendedor = 0
                    End If
                    If Not dr("Nm_Observacao") Is DBNull.Value Then
                        .NmObservacao = CStr(dr("Nm_Observacao"))
                    Else
                        .NmObservacao = String.Empty
                    End If
                End With

                notaSaida = nota
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs whether the query succeeds or fails, so the connection is closed on
            ' every path.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return notaSaida
    End Function

    ''' <summary>
    ''' Método interno para salvar um item de uma nota de saída em memória. Usado para salvar todos os itens ao incluir uma nota de saída
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Empresa</param>
    ''' <param name="CdTipoNF">Tipo de nota</param>
    ''' <param name="NoNota">Número da nota de saída</param>
    Friend Sub _salvarItemNotaSaida(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        ' Passing 0 as the product code matches _excluirTodosItemNotaSaida, which uses it for
        ' every item of the note, while the product-based delete passes a real code.
        Dim listaItem As List(Of ItemNotaSaidaBO) = _consultarItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, 0)

        For Each itemNota As ItemNotaSaidaBO In listaItem
            With itemNota
                ' The loaded items are rebound to this instance's Me.BDados so that _salvar runs
                ' in the same database context as the note.
                .DefinirBDados(Me.BDados)

                'Chamar _salvar() ao invés de _incluir() ou _alterar()
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Método interno para salvar um item em memória em uma nota de saída em memória
    ''' </summary>
    ''' <param name="ItemNotaSaidaBO">Item de nota de saída alterada</param>
    ''' <remarks>Usado para alterar o item sem salvar no banco de dados. Usado para evitar inconsistências em caso de cancelamento de nota</remarks>
    Friend Function _salvarItemNotaSaida(ItemNotaSaidaBO As ItemNotaSaidaBO, IcEditandoItem As Boolean) As ItemNotaSaidaBO
        ' A new item is built and saved instead of changing the argument; callers must use the
        ' returned object, because that is the one that was persisted.
        Dim itemNota As New ItemNotaSaidaBO(Me.BDados)

        With itemNota
            .CdPessoaUsuaria = ItemNotaSaidaBO.CdPessoaUsuaria
            .NoNota = ItemNotaSaidaBO.NoNota
            .CdProduto = ItemNotaSaidaBO.CdProduto
            .CdTipoNF = ItemNotaSaidaBO.CdTipoNF
            .NoItem = ItemNotaSaidaBO.NoItem
            ' When editing, the item is loaded by its full key including NoItem; otherwise it is
            ' located by product within the note.
            If IcEditandoItem Then
                ._consultar()
            Else
                ._consultarItemComBaseNoProduto()
            End If
            ' CdOperacao and the values below are set after the lookup, so the caller's data
            ' overrides whatever the lookup loaded.
            .CdOperacao = ItemNotaSaidaBO.CdOperacao


            ' If the flag is false, the classification and CFOP come from the product record. If
            ' it is true, the caller's classification and CdCfopItem are kept, and CdCompCFOP
            ' keeps what the lookup loaded.
            If Not ItemNotaSaidaBO.IcNaoAlterarDadosComBaseNoCadastroDoProduto Then
                .DsClassificacaoFiscal = ItemNotaSaidaBO.ObterProdutoBO().DsClassificacaoFiscal

                ' The CFOP depends on whether the company and the customer are in the same UF: the
                ' same UF gives the state-sale CFOP, and a different UF gives the interstate one.
                If Contexto.EmpresaUsuariaBO._obterPessoa().CdUF = ItemNotaSaidaBO.CdUFCliente Then
                    ' For an own-issue NFC-e in the customer's UF, the state-sale CFOP is used for
                    ' both CFOP fields.
                    If .CdTipoNF = Comum.Enumerador.TipoNF.NFCeEmissaoPropria Then 'Esta nota fiscal somente gera pagamento, não uma venda
                        .CdCfopItem = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaEstadual
                        .CdCompCFOP = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaEstadual
                    Else
                        If Contexto.EmpresaUsuariaBO._obterPessoa().CdUF = ItemNotaSaidaBO.CdUFCliente Then
                            .CdCfopItem = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaEstadual
                            .CdCompCFOP = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaEstadual
                        Else
                            .CdCfopItem = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaInterestadual
                            .CdCompCFOP = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaInterestadual
                        End If
                    End If
                Else
                    ' A customer in another UF always gets the interstate CFOP, whatever the note
                    ' type.
                    .CdCfopItem = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaInterestadual
                    .CdCompCFOP = ItemNotaSaidaBO.ObterProdutoBO()._obterNaturezaProduto().CdCFOPVendaInterestadual
                End If
            Else
                .DsClassificacaoFiscal = ItemNotaSaidaBO.DsClassificacaoFiscal
                .CdCfopItem = ItemNotaSaidaBO.CdCfopItem
            End If

            ' The unit always comes from the product, even when the flag asks to keep the item's
            ' data.
            .CdUnidade = ItemNotaSaidaBO.ObterProdutoBO().CdUnidade
            .VlUnitVenda = ItemNotaSaidaBO.VlUnitVenda
            If Not ItemNotaSaidaBO.IcNaoAlterarDadosComBaseNoCadastroDoProduto Then
                ' The table price is looked up again from the product price for this company
                ' unless the item keeps its own.
                .VlUnitTabela = _ProdutoBP()._obterPrecoDoProduto(ItemNotaSaidaBO.CdPessoaUsuaria, ItemNotaSaidaBO.CdProduto)
            Else
                .VlUnitTabela = ItemNotaSaidaBO.VlUnitTabela
            End If


            .CdAbastecimento = ItemNotaSaidaBO.CdAbastecimento

            ' Under tax regime 1, the product's tax situation is prefixed with "0" regardless of
            ' the flag; for example "102" becomes "0102".
            If Contexto.EmpresaUsuariaBO.NoTipoTributacaoFederal = 1 Then 'Adicionado para o simples nacional
                .NoSitTributaria = "0" & ItemNotaSaidaBO.ObterProdutoBO().NoSitTributaria
            Else
                If Not ItemNotaSaidaBO.IcNaoAlterarDadosComBaseNoCadastroDoProduto Then
                    .NoSitTributaria = ItemNotaSaidaBO.ObterProdutoBO().NoSitTributaria
                Else
                    .NoSitTributaria = ItemNotaSaidaBO.NoSitTributaria
                End If
            End If

            If Not ItemNotaSaidaBO.IcNaoAlterarDadosComBaseNoCadastroDoProduto Then
                .TxIcms = ItemNotaSaidaBO.ObterProdutoBO().TxIcms
                .NoTribIcms = ItemNotaSaidaBO.ObterProdutoBO().NoTribIcms
            Else
                .TxIcms = ItemNotaSaidaBO.TxIcms
                .NoTribIcms = ItemNotaSaidaBO.NoTribIcms
            End If
            .QtUnidade = ItemNotaSaidaBO.QtUnidade
            ' The previous ST value is taken from the incoming item's current VlIcmsSTItem before
            ' the ST fields are copied.
            .VlIcmsStAnterior = ItemNotaSaidaBO.VlIcmsSTItem
            .VlBCIcmsItem = ItemNotaSaidaBO.VlBCIcmsItem
            .VlIcmsItem = ItemNotaSaidaBO.VlIcmsItem
            .VlBCIcmsSTItem = ItemNotaSaidaBO.VlBCIcmsSTItem
            .VlIcmsSTItem = ItemNotaSaidaBO.VlIcmsSTItem
            .VlIPIItem = ItemNotaSaidaBO.VlIPIItem
            .TxIPIItem = ItemNotaSaidaBO.TxIPIItem

            ' NoItem 0 marks a new item: it gets the next number from _obterNoItemNotaSaida and is
            ' inserted. A nonzero number is inserted only if it does not yet exist, and is updated
            ' otherwise.
            If .NoItem = 0 Then
                .NoItem = _ItemNotaSaidaBP()._obterNoItemNotaSaida(ItemNotaSaidaBO.CdPessoaUsuaria, ItemNotaSaidaBO.NoNota, ItemNotaSaidaBO.CdTipoNF)
                ._incluir()
            Else
                If Not ._existe() Then
                    ._incluir()
                Else
                    ._alterar()
                End If
            End If

            ' After the item is stored, a linked fuelling record with a positive code is settled
            ' through _baixarAbastecimento.
            If .CdAbastecimento > 0 Then
                _AbastecimentoBP()._baixarAbastecimento(.CdPessoaUsuaria, .CdAbastecimento)
            End If
        End With

        Return itemNota
    End Function
    ''' <summary>
    ''' Método interno para excluir um item de uma nota de saída
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Empresa</param>
    ''' <param name="CdTipoNF">Tipo de nota</param>
    ''' <param name="NoNota">Número da nota de saída</param>
    ''' <param name="NoItem">Número do item</param>
    Friend Sub _excluirItemNotaSaida(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, NoItem As Integer)
        Dim itemNota As New ItemNotaSaidaBO(Me.BDados)

        With itemNota
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdTipoNF = CdTipoNF
            .NoNota = NoNota
            .NoItem = NoItem
            ' The item is loaded by its full key before deletion so that _excluir acts on the
            ' stored record.
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Deletes every item of the note returned by _consultarItemNotaSaida for the given product
    ''' code.
    ''' </summary>
    Friend Sub _excluirItemNotaSaidaComBaseNoProduto(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer, CdProduto As Integer)
        Dim listaItem As List(Of ItemNotaSaidaBO) = _consultarItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, CdProduto)

        For Each itemNota As ItemNotaSaidaBO In listaItem
            With itemNota
                .DefinirBDados(Me.BDados)
                ' Each listed item is rebound to Me.BDados and reloaded before it is deleted.
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Deletes all items of the note, using product code 0 in the lookup.
    ''' </summary>
    Friend Sub _excluirTodosItemNotaSaida(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        Dim listaItem As List(Of ItemNotaSaidaBO) = _consultarItemNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota, 0)

        For Each itemNota As ItemNotaSaidaBO In listaItem
            With itemNota
                .DefinirBDados(Me.BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Delegates to the DAL method of the same name, passing this instance's shared Me.BDados.
    ''' </summary>
    Friend Sub _excluirRecebimentoDeNFCeAlteradaOuExcluida(CdPessoaUsuaria As Integer, CdTipoNF As Integer, NoNota As Integer)
        Dim notaSaidaDAL As INotaSaidaDAL = FabricaDeDados.FabricarNotaSaidaDAL()
        With notaSaidaDAL
            ._excluirRecebimentoDeNFCeAlteradaOuExcluida(Me.BDados, CdPessoaUsuaria, CdTipoNF, NoNota)
        End With
    End Sub

End Class
