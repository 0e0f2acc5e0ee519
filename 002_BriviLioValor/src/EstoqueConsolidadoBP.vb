' Reads and writes consolidated stock rows keyed by CdPessoaUsuaria, CdProduto and DtReferencia,
' turning DAL readers into EstoqueConsolidadoBO objects and sending writes back through each
' object's own methods. Every public method opens the shared BancoDeDados, runs the
' _acessoPermitido check, does its work and closes the connection in a Finally block. The Friend
' _consultar and _obter do the same reads without opening or closing the connection, so their
' caller must open BDados first; the Friend constructor lets such a caller hand in its own
' BancoDeDados. Salvar and Excluir close the connection after the permission check and reopen it
' inside a new TransactionScope, so their writes commit or roll back together.
Imports System.Data.Common
Imports System.Transactions

Public Class EstoqueConsolidadoBP

    ''' <summary>
    ''' Connection holder that is passed to every EstoqueConsolidadoBO this class creates, reads or
    ''' writes; only a constructor sets it.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Retorna o banco de dados que está cuidando da conexao
    ''' </summary>    
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Retorna o usuario relacionado ao companhia do bp
    ''' </summary>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EstoqueConsolidadoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module with an empty second
    ''' argument. A module not listed in the Select leaves BDados as Nothing, so later calls would
    ''' have no connection object. ByRef does not change either argument here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.MercadoFacil
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MercadoFacil, "")
            Case Comum.Enumerador.ModuloSistema.ValorEscritorio
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorEscritorio, "")
            Case Comum.Enumerador.ModuloSistema.ValorFit
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFit, "")
            Case Comum.Enumerador.ModuloSistema.ValorX
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorX, "")
            Case Comum.Enumerador.ModuloSistema.ValorRestaurante
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorRestaurante, "")
            Case Comum.Enumerador.ModuloSistema.Project
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Project, "")
            Case Comum.Enumerador.ModuloSistema.Agricola
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agricola, "")
            Case Comum.Enumerador.ModuloSistema.Fazenda
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fazenda, "")
            Case Comum.Enumerador.ModuloSistema.NFeTransmissor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFeTransmissor, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.ValorDeveres
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorDeveres, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados, for example one it has
    ''' already opened. The connection-less _consultar and _obter depend on that.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public Event AndamentoEstoqueConsolidado(ByVal DsAndamento As String)

    ''' <summary>
    ''' Busca o estoque para preeencher o objeto
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                              Optional ByVal CdProduto As Integer = Nothing,
                              Optional ByVal DtReferencia As Date = Nothing) As List(Of EstoqueConsolidadoBO)

        ' Optional arguments default to Nothing, which VB turns into 0 for Integer and
        ' Date.MinValue for Date. The DAL receives those values as they are, so it decides how an
        ' unset filter is treated. When no row matches, the result is an empty list, never
        ' Nothing.
        Dim _vDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL()

        Dim _vRead As DbDataReader = Nothing
        Dim _vRetorno As New List(Of EstoqueConsolidadoBO)

        Try
            'Abre a conexão
            Me.BDados.AbrirConexao()

            ' The check comes after AbrirConexao because _acessoPermitido loads the user through
            ' BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _vRead = _vDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

            ' The reader moves forward once, so the rows come out in the order the DAL returns
            ' them, and each row becomes a new BO bound to the same BDados.
            Do While (_vRead.Read())

                Dim NovoEstoque As New EstoqueConsolidadoBO(Me.BDados)

                With NovoEstoque
                    ' A DBNull column sets the property to Nothing, which VB converts to the
                    ' default of the property's type. For a value-type property, a null column and
                    ' a stored default therefore look the same afterwards.
                    If _vRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _vRead("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _vRead("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _vRead("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If _vRead("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = _vRead("Dt_Referencia")
                    Else
                        .DtReferencia = Nothing
                    End If
                    If _vRead("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _vRead("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _vRead("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = _vRead("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If _vRead("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = _vRead("Qt_Estoque")
                    Else
                        .QtEstoque = Nothing
                    End If
                    If _vRead("Vl_CustoMedio") IsNot DBNull.Value Then
                        .VlCustoMedio = _vRead("Vl_CustoMedio")
                    Else
                        .VlCustoMedio = Nothing
                    End If
                    If _vRead("Vl_IcmsRecuperar") IsNot DBNull.Value Then
                        .VlIcmsRecuperar = _vRead("Vl_IcmsRecuperar")
                    Else
                        .VlIcmsRecuperar = Nothing
                    End If
                    If _vRead("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _vRead("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                ' A row is added only after all nine columns have mapped. A failed cast on any
                ' column ends the whole query instead of skipping that row.
                _vRetorno.Add(NovoEstoque)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, closing both the connection and the reader. The
            ' reader can still be Nothing if the failure happened before the DAL call, hence the
            ' check.
            Me.BDados.FecharConexao()
            If _vRead IsNot Nothing Then _vRead.Close()
        End Try

        ' Returned only after the Finally has run, so the caller gets the list with the connection
        ' already closed.
        Return _vRetorno

    End Function

    ''' <summary>
    ''' Busca o estoque para preeencher o objeto
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                              ByRef CdProduto As Integer,
                              ByRef DtReferencia As Date) As EstoqueConsolidadoBO


        ' The three tests are joined with And, so the call is rejected only when every key is at
        ' its default. For example, CdPessoaUsuaria = 0, CdProduto = 15 and an unset date pass the
        ' guard and reach the DAL.
        If CdPessoaUsuaria = Nothing And
           CdProduto = Nothing And
           DtReferencia = Nothing Then

            Throw New Exception("Erro na consulta da EstoqueConsolidado, não foi informado o código para pesquisa")

        End If

        Dim _vDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL()

        Dim _vRead As DbDataReader = Nothing
        Dim _vRetorno As EstoqueConsolidadoBO = Nothing

        Try
            'Abre a conexão
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives the keys as given, including 0 or Date.MinValue for any key left
            ' unset.
            _vRead = _vDAL._obter(Me.BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

            ' Only the first row is mapped. If the reader is empty, the method returns Nothing
            ' instead of throwing.
            If _vRead.Read Then

                Dim NovoEstoque As New EstoqueConsolidadoBO(Me.BDados)

                With NovoEstoque
                    If _vRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _vRead("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _vRead("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _vRead("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If _vRead("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = _vRead("Dt_Referencia")
                    Else
                        .DtReferencia = Nothing
                    End If
                    If _vRead("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _vRead("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _vRead("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = _vRead("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If _vRead("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = _vRead("Qt_Estoque")
                    Else
                        .QtEstoque = Nothing
                    End If
                    If _vRead("Vl_CustoMedio") IsNot DBNull.Value Then
                        .VlCustoMedio = _vRead("Vl_CustoMedio")
                    Else
                        .VlCustoMedio = Nothing
                    End If
                    If _vRead("Vl_IcmsRecuperar") IsNot DBNull.Value Then
                        .VlIcmsRecuperar = _vRead("Vl_IcmsRecuperar")
                    Else
                        .VlIcmsRecuperar = Nothing
                    End If
                    If _vRead("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _vRead("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                _vRetorno = NovoEstoque

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _vRead IsNot Nothing Then _vRead.Close()
        End Try

        Return _vRetorno

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. BDados must
    ''' already be open when this is called, and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                              Optional ByVal CdProduto As Integer = Nothing,
                              Optional ByVal DtReferencia As Date = Nothing) As List(Of EstoqueConsolidadoBO)

        Dim _vDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL()

        Dim _vRead As DbDataReader = Nothing
        Dim _vRetorno As New List(Of EstoqueConsolidadoBO)

        Try
            'Não abre a conexão

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _vRead = _vDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

            Do While (_vRead.Read())

                Dim NovoEstoque As New EstoqueConsolidadoBO(Me.BDados)

                With NovoEstoque
                    If _vRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _vRead("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _vRead("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _vRead("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If _vRead("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = _vRead("Dt_Referencia")
                    Else
                        .DtReferencia = Nothing
                    End If
                    If _vRead("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _vRead("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _vRead("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = _vRead("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If _vRead("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = _vRead("Qt_Estoque")
                    Else
                        .QtEstoque = Nothing
                    End If
                    If _vRead("Vl_CustoMedio") IsNot DBNull.Value Then
                        .VlCustoMedio = _vRead("Vl_CustoMedio")
                    Else
                        .VlCustoMedio = Nothing
                    End If
                    If _vRead("Vl_IcmsRecuperar") IsNot DBNull.Value Then
                        .VlIcmsRecuperar = _vRead("Vl_IcmsRecuperar")
                    Else
                        .VlIcmsRecuperar = Nothing
                    End If
                    If _vRead("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _vRead("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                _vRetorno.Add(NovoEstoque)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If _vRead IsNot Nothing Then _vRead.Close()
        End Try

        Return _vRetorno

    End Function

    ''' <summary>
    ''' Works like Obter, with the same key guard, first-row mapping and Nothing when no row
    ''' matches, but the caller opens and closes BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                              ByRef CdProduto As Integer,
                              ByRef DtReferencia As Date) As EstoqueConsolidadoBO


        If CdPessoaUsuaria = Nothing And
           CdProduto = Nothing And
           DtReferencia = Nothing Then

            Throw New Exception("Erro na consulta da EstoqueConsolidado, não foi informado o código para pesquisa")

        End If

        Dim _vDAL As IEstoqueConsolidadoDAL = FabricaDeDados.FabricarEstoqueConsolidadoDAL()

        Dim _vRead As DbDataReader = Nothing
        Dim _vRetorno As EstoqueConsolidadoBO = Nothing

        Try
            'Não abre a conexão

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _vRead = _vDAL._obter(Me.BDados, CdPessoaUsuaria, CdProduto, DtReferencia)

            If _vRead.Read Then

                Dim NovoEstoque As New EstoqueConsolidadoBO(Me.BDados)

                With NovoEstoque
                    If _vRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _vRead("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _vRead("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = _vRead("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If
                    If _vRead("Dt_Referencia") IsNot DBNull.Value Then
                        .DtReferencia = _vRead("Dt_Referencia")
                    Else
                        .DtReferencia = Nothing
                    End If
                    If _vRead("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _vRead("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _vRead("No_ChecksumPAF") IsNot DBNull.Value Then
                        .NoChecksumPAF = _vRead("No_ChecksumPAF")
                    Else
                        .NoChecksumPAF = Nothing
                    End If
                    If _vRead("Qt_Estoque") IsNot DBNull.Value Then
                        .QtEstoque = _vRead("Qt_Estoque")
                    Else
                        .QtEstoque = Nothing
                    End If
                    If _vRead("Vl_CustoMedio") IsNot DBNull.Value Then
                        .VlCustoMedio = _vRead("Vl_CustoMedio")
                    Else
                        .VlCustoMedio = Nothing
                    End If
                    If _vRead("Vl_IcmsRecuperar") IsNot DBNull.Value Then
                        .VlIcmsRecuperar = _vRead("Vl_IcmsRecuperar")
                    Else
                        .VlIcmsRecuperar = Nothing
                    End If
                    If _vRead("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _vRead("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                _vRetorno = NovoEstoque

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _vRead IsNot Nothing Then _vRead.Close()
        End Try

        Return _vRetorno

    End Function

    ''' <summary>
    ''' Persiste uma lista no banco
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueConsolidadoBO As List(Of EstoqueConsolidadoBO))

        ' Opens the connection, checks the Alterar permission and closes it again, then reopens
        ' BDados inside a TransactionScope with RequiresNew. The connection is therefore opened
        ' under a fresh ambient transaction, separate from any transaction the caller holds. Only
        ' items whose FoiAtualizado is True are rebound and saved; the rest are skipped, and an
        ' empty list commits nothing.
        Try

            'Abre a conexão
            Me.BDados.AbrirConexao()

            'Verifica se pode salvar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha conexção
            BDados.FecharConexao()

            'Abre uma transacao
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexção
                Me.BDados.AbrirConexao()

                'Laco nos objetos da coleção
                For Each _iEstoqueConsolidado In EstoqueConsolidadoBO
                    'Verifica se o objeto foi atualizado
                    If _iEstoqueConsolidado.FoiAtualizado Then
                        'Atualiza o Objeto com um novo banco(pois é uma transacao)
                        _iEstoqueConsolidado.DefinirBDados(BDados)
                        'Salva no Banco
                        _iEstoqueConsolidado._salvar()
                    End If
                Next

                'Comita o que foi feito no banco
                _TransactionScope.Complete()

            End Using

        Catch ex As Exception
            ' Reaching this from inside the Using means Complete was never called, so disposing
            ' the scope rolled back every save made in this call. The Finally then closes the
            ' connection.
            Throw ex
        Finally
            'Fecha a conexão
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object without looking at FoiAtualizado, and it
    ''' uses the same close-then-reopen pattern around a RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO)

        Try

            'Abre a conexão
            Me.BDados.AbrirConexao()

            'Verifica se pode salvar
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If


            'Fecha conexção
            BDados.FecharConexao()

            'Abre uma transacao
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexção
                Me.BDados.AbrirConexao()
                ' Rebinds the object to this BDados so _salvar runs on the connection that was
                ' opened inside the scope.
                EstoqueConsolidadoBO.DefinirBDados(Me.BDados)
                'Salva no Banco
                EstoqueConsolidadoBO._salvar()

                'Comita o que foi feito no banco
                _TransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir, and returns a new, unsaved
    ''' EstoqueConsolidadoBO bound to BDados.
    ''' </summary>
    Public Function Novo() As EstoqueConsolidadoBO

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ' The object is created before the Finally closes the connection, so it holds BDados
            ' in a closed state. Each later public call on this class opens it again.
            Return New EstoqueConsolidadoBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' No TransactionScope here: the insert runs on the plain connection opened below, and the
    ''' Integer returned is whatever _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef EstoqueConsolidado As EstoqueConsolidadoBO) As Integer

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            'Atualiza o Objeto com o banco
            EstoqueConsolidado.DefinirBDados(Me.BDados)
            'Inclui o Objeto
            Return EstoqueConsolidado._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks Alterar and calls _alterar on the connection opened here, without a transaction scope
    ''' and without consulting FoiAtualizado.
    ''' </summary>
    Public Sub Alterar(ByRef EstoqueConsolidado As EstoqueConsolidadoBO)

        Try

            'Abre a conexão
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            'Atualiza o Objeto com o banco
            EstoqueConsolidado.DefinirBDados(Me.BDados)
            'Altera o Objeto
            EstoqueConsolidado._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Exclue uma lista no banco
    ''' </summary>
    ''' <param name="EstoqueConsolidadoBO"></param>
    ''' <param name="IcSincronizando">Ignora se a DsOperacao for Integração, obrigatório apenas no DAL.</param>
    Public Sub Excluir(ByRef EstoqueConsolidadoBO As List(Of EstoqueConsolidadoBO),
                       Optional IcSincronizando As Boolean = False)


        ' Follows the same open, check, close and reopen pattern as the list Salvar, but deletes
        ' every item with no FoiAtualizado filter. If any _excluir throws, the scope is disposed
        ' without Complete, and none of this call's deletions are kept.
        Try

            'Abre a conexão
            Me.BDados.AbrirConexao()

            'Verifica se pode excluir
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha conexção
            BDados.FecharConexao()

            'Abre uma transacao
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexção
                Me.BDados.AbrirConexao()

                'Laco nos objetos da coleção
                For Each _iEstoqueConsolidado In EstoqueConsolidadoBO
                    'Atualiza o Objeto com um novo banco(pois é uma transacao)
                    _iEstoqueConsolidado.DefinirBDados(BDados)
                    'Exclui do Banco
                    _iEstoqueConsolidado._excluir()
                Next

                'Comita o que foi feito no banco
                _TransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclue um objeto no banco
    ''' </summary>
    ''' <param name="EstoqueConsolidadoBO"></param>
    ''' <param name="IcSincronizando">Ignora se a DsOperacao for Integração, obrigatório apenas no DAL.</param>
    Public Sub Excluir(ByRef EstoqueConsolidadoBO As EstoqueConsolidadoBO,
                       Optional IcSincronizando As Boolean = False)


        ' Deletes a single object inside its own RequiresNew scope. It is rebound to BDados first
        ' so _excluir uses the connection opened within that scope.
        Try

            'Abre a conexão
            Me.BDados.AbrirConexao()

            'Verifica se pode excluir
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'Fecha conexção
            BDados.FecharConexao()

            'Abre uma transacao
            Using _TransactionScope As New TransactionScope(TransactionScopeOption.RequiresNew)

                'Abre conexção
                Me.BDados.AbrirConexao()

                EstoqueConsolidadoBO.DefinirBDados(Me.BDados)
                'Exclui do Banco
                EstoqueConsolidadoBO._excluir()

                'Comita o que foi feito no banco
                _TransactionScope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with usuarioVO and BDados, so BDados must be
    ''' open when this runs. The answer itself depends only on dsMetodo: the five names in the
    ''' Select return True, and any other name throws. A misspelled method name therefore raises an
    ''' error instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim _vRetorno As Boolean = False

        Dim _vUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"
                _vRetorno = True
            Case "Incluir"
                _vRetorno = True
            Case "Alterar"
                _vRetorno = True
            Case "Excluir"
                _vRetorno = True
            ' The case label is spelled Impremir, so a caller has to pass exactly that string to
            ' reach it.
            Case "Impremir"
                _vRetorno = True
            Case Else
                ' The exception message joins dsMetodo with the support text before formatting, so
                ' the method name appears in the error shown to the user.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return _vRetorno

    End Function

End Class
