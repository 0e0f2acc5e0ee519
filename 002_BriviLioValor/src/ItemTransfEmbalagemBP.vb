''' <summary>
''' Business-process layer for transfer-packaging item records. It checks the operation name with
''' _acessoPermitido, sends reads to the IItemTransfEmbalagemDAL that FabricaDeDados builds, and
''' sends writes to the ItemTransfEmbalagemBO objects themselves. Each public method opens the
''' shared BancoDeDados, runs the permission check, does its work and closes the connection in a
''' Finally block. The Friend _consultar and _obter variants skip the open and close so that a
''' caller already holding the connection can use them. Reads copy each reader row into a new
''' ItemTransfEmbalagemBO and replace database NULLs with zero, False or String.Empty. Batch saves
''' and all deletes run inside a new TransactionScope, so a call's writes are committed only when
''' every item succeeds.
''' </summary>
Public Class ItemTransfEmbalagemBP

    ''' <summary>
    ''' Connection wrapper shared by every method and handed to each BO created or saved here; a
    ''' constructor sets it once and the read-only BDados property exposes it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Current user as given by the caller; only _acessoPermitido reads it, through the usuarioVO
    ''' property.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or with an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemTransfEmbalagemBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module, each listed case passing the same enum value
    ''' through. A module value not listed here leaves _BDados as Nothing. Both parameters are ByRef
    ''' but neither is reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.AgtValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AgtValor)
            Case Comum.Enumerador.ModuloSistema.AutoCom
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AutoCom)
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor)
            Case Comum.Enumerador.ModuloSistema.ValorLoja
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorLoja)
            Case Comum.Enumerador.ModuloSistema.ValorAtendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAtendimento)
            Case Comum.Enumerador.ModuloSistema.FinancasBase
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinancasBase)
            Case Comum.Enumerador.ModuloSistema.FinancasCD
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinancasCD)
            Case Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCTe)
            Case Comum.Enumerador.ModuloSistema.ValorLE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorLE)
            Case Comum.Enumerador.ModuloSistema.ValorMob
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMob)
            Case Comum.Enumerador.ModuloSistema.ValorMobCD
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMobCD)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by another component, so work done here runs on that same
    ''' connection object rather than on a new one built for a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoItemTransfEmbalagem(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one BO per row the data layer yields for the two filters. Both filters default to 0
    ''' and reach the data layer's _consultar unchanged. An empty reader gives an empty list, never
    ''' Nothing. The permission check runs after the connection opens, so a refusal still reaches
    ''' the Finally that closes it.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoTransferencia As Integer = 0) As List(Of ItemTransfEmbalagemBO)
        Dim factory As IItemTransfEmbalagemDAL
        factory = FabricaDeDados.FabricarItemTransfEmbalagemDAL

        ' Starts as Nothing so the Finally can tell whether the query ran before it tries to close
        ' the reader.
        Dim dr As Common.DbDataReader = Nothing
        Dim ItemTransfEmbalagemBOL As New List(Of ItemTransfEmbalagemBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The data layer runs the query on BDados and returns an open reader, which the loop
            ' below reads forward once.
            dr = factory._consultar(BDados, CdPessoaUsuaria, NoTransferencia)

            Do While dr.Read()
                ' Each BO receives this class's BDados, so later saves from it use the same
                ' connection unless DefinirBDados replaces it.
                Dim ItemTransfEmbalagemBO As New ItemTransfEmbalagemBO(BDados)
                With ItemTransfEmbalagemBO
                    ' Every column follows one pattern. NULL becomes the type's empty value: 0 for
                    ' codes and checksum, 0.0 for quantities, False for Ic_Sincronizado and
                    ' String.Empty for names. Otherwise the raw value is assigned and converted to
                    ' the property's type. For example, a row with Qt_UnidadeEntrada NULL and
                    ' Qt_UnidadeBaixa 12 yields QtUnidadeEntrada 0.0 and QtUnidadeBaixa 12.
                    If Not dr("Cd_KardexBaixa") Is DBNull.Value Then
                        .CdKardexBaixa = dr("Cd_KardexBaixa")
                    Else
                        .CdKardexBaixa = 0
                    End If
                    If Not dr("Cd_KardexEntrada") Is DBNull.Value Then
                        .CdKardexEntrada = dr("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Cd_ProdutoBaixa") Is DBNull.Value Then
                        .CdProdutoBaixa = dr("Cd_ProdutoBaixa")
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not dr("Cd_ProdutoEntrada") Is DBNull.Value Then
                        .CdProdutoEntrada = dr("Cd_ProdutoEntrada")
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Transferencia") Is DBNull.Value Then
                        .NoTransferencia = dr("No_Transferencia")
                    Else
                        .NoTransferencia = 0
                    End If
                    If Not dr("Qt_UnidadeBaixa") Is DBNull.Value Then
                        .QtUnidadeBaixa = dr("Qt_UnidadeBaixa")
                    Else
                        .QtUnidadeBaixa = 0.0
                    End If
                    If Not dr("Qt_UnidadeEntrada") Is DBNull.Value Then
                        .QtUnidadeEntrada = dr("Qt_UnidadeEntrada")
                    Else
                        .QtUnidadeEntrada = 0.0
                    End If
                    If Not dr("Nm_ProdutoBaixa") Is DBNull.Value Then
                        .NmProdutoBaixa = dr("Nm_ProdutoBaixa")
                    Else
                        .NmProdutoBaixa = String.Empty
                    End If
                    If Not dr("Nm_ProdutoEntrada") Is DBNull.Value Then
                        .NmProdutoEntrada = dr("Nm_ProdutoEntrada")
                    Else
                        .NmProdutoEntrada = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemTransfEmbalagemBOL.Add(ItemTransfEmbalagemBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection opened above is closed whether the loop finishes or throws, and the
            ' reader is closed only if the query produced one.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()

        End Try
        ' Returned after the Finally has run, so the list holds values already copied out of the
        ' closed reader.
        Return ItemTransfEmbalagemBOL
    End Function


    ''' <summary>
    ''' Loads at most one record by user code and transfer number. It returns Nothing when the
    ''' reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As ItemTransfEmbalagemBO
        ' Comparing an Integer with Nothing compares it with 0, and And needs both sides true.
        ' Only the pair (0, 0) is refused, and it is refused before any connection opens; Obter(0,
        ' 15) passes and reaches the data layer.
        If CdPessoaUsuaria = Nothing And NoTransferencia = Nothing Then
            Throw New System.Exception("Erro na consulta da ItemTransfEmbalagem, não foi informado o código para pesquisa")
        End If
        Dim factory As IItemTransfEmbalagemDAL
        factory = FabricaDeDados.FabricarItemTransfEmbalagemDAL

        Dim dr As Common.DbDataReader = Nothing
        Dim ItemTransfEmbalagemBO As ItemTransfEmbalagemBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = factory._obter(BDados, CdPessoaUsuaria, NoTransferencia)
            ' An If, not a loop: only the first row is mapped, and any further rows are ignored.
            If dr.Read() Then
                ItemTransfEmbalagemBO = New ItemTransfEmbalagemBO(BDados)
                With ItemTransfEmbalagemBO
                    If Not dr("Cd_KardexBaixa") Is DBNull.Value Then
                        .CdKardexBaixa = dr("Cd_KardexBaixa")
                    Else
                        .CdKardexBaixa = 0
                    End If
                    If Not dr("Cd_KardexEntrada") Is DBNull.Value Then
                        .CdKardexEntrada = dr("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Cd_ProdutoBaixa") Is DBNull.Value Then
                        .CdProdutoBaixa = dr("Cd_ProdutoBaixa")
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not dr("Cd_ProdutoEntrada") Is DBNull.Value Then
                        .CdProdutoEntrada = dr("Cd_ProdutoEntrada")
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Transferencia") Is DBNull.Value Then
                        .NoTransferencia = dr("No_Transferencia")
                    Else
                        .NoTransferencia = 0
                    End If
                    If Not dr("Qt_UnidadeBaixa") Is DBNull.Value Then
                        .QtUnidadeBaixa = dr("Qt_UnidadeBaixa")
                    Else
                        .QtUnidadeBaixa = 0.0
                    End If
                    If Not dr("Qt_UnidadeEntrada") Is DBNull.Value Then
                        .QtUnidadeEntrada = dr("Qt_UnidadeEntrada")
                    Else
                        .QtUnidadeEntrada = 0.0
                    End If
                    If Not dr("Nm_ProdutoBaixa") Is DBNull.Value Then
                        .NmProdutoBaixa = dr("Nm_ProdutoBaixa")
                    Else
                        .NmProdutoBaixa = String.Empty
                    End If
                    If Not dr("Nm_ProdutoEntrada") Is DBNull.Value Then
                        .NmProdutoEntrada = dr("Nm_ProdutoEntrada")
                    Else
                        .NmProdutoEntrada = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return ItemTransfEmbalagemBO
    End Function


    ''' <summary>
    ''' Same mapping as Consultar, but BDados is left alone. The caller must already have opened the
    ''' connection and is responsible for closing it; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoTransferencia As Integer = 0) As List(Of ItemTransfEmbalagemBO)
        Dim factory As IItemTransfEmbalagemDAL
        factory = FabricaDeDados.FabricarItemTransfEmbalagemDAL

        Dim dr As Common.DbDataReader = Nothing
        Dim ItemTransfEmbalagemBOL As New List(Of ItemTransfEmbalagemBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = factory._consultar(BDados, CdPessoaUsuaria, NoTransferencia)

            Do While dr.Read()
                Dim ItemTransfEmbalagemBO As New ItemTransfEmbalagemBO(BDados)
                With ItemTransfEmbalagemBO
                    If Not dr("Cd_KardexBaixa") Is DBNull.Value Then
                        .CdKardexBaixa = dr("Cd_KardexBaixa")
                    Else
                        .CdKardexBaixa = 0
                    End If
                    If Not dr("Cd_KardexEntrada") Is DBNull.Value Then
                        .CdKardexEntrada = dr("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Cd_ProdutoBaixa") Is DBNull.Value Then
                        .CdProdutoBaixa = dr("Cd_ProdutoBaixa")
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not dr("Cd_ProdutoEntrada") Is DBNull.Value Then
                        .CdProdutoEntrada = dr("Cd_ProdutoEntrada")
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Transferencia") Is DBNull.Value Then
                        .NoTransferencia = dr("No_Transferencia")
                    Else
                        .NoTransferencia = 0
                    End If
                    If Not dr("Qt_UnidadeBaixa") Is DBNull.Value Then
                        .QtUnidadeBaixa = dr("Qt_UnidadeBaixa")
                    Else
                        .QtUnidadeBaixa = 0.0
                    End If
                    If Not dr("Qt_UnidadeEntrada") Is DBNull.Value Then
                        .QtUnidadeEntrada = dr("Qt_UnidadeEntrada")
                    Else
                        .QtUnidadeEntrada = 0.0
                    End If
                    If Not dr("Nm_ProdutoBaixa") Is DBNull.Value Then
                        .NmProdutoBaixa = dr("Nm_ProdutoBaixa")
                    Else
                        .NmProdutoBaixa = String.Empty
                    End If
                    If Not dr("Nm_ProdutoEntrada") Is DBNull.Value Then
                        .NmProdutoEntrada = dr("Nm_ProdutoEntrada")
                    Else
                        .NmProdutoEntrada = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ItemTransfEmbalagemBOL.Add(ItemTransfEmbalagemBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()

        End Try
        Return ItemTransfEmbalagemBOL
    End Function
    ''' <summary>
    ''' Connection-neutral twin of Obter with the same (0, 0) guard; the caller owns opening and
    ''' closing BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoTransferencia As Integer) As ItemTransfEmbalagemBO
        If CdPessoaUsuaria = Nothing And NoTransferencia = Nothing Then
            Throw New System.Exception("Erro na consulta da ItemTransfEmbalagem, não foi informado o código para pesquisa")
        End If
        Dim factory As IItemTransfEmbalagemDAL
        factory = FabricaDeDados.FabricarItemTransfEmbalagemDAL

        Dim dr As Common.DbDataReader = Nothing
        Dim ItemTransfEmbalagemBO As ItemTransfEmbalagemBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = factory._obter(BDados, CdPessoaUsuaria, NoTransferencia)
            If dr.Read() Then
                ItemTransfEmbalagemBO = New ItemTransfEmbalagemBO(BDados)
                With ItemTransfEmbalagemBO
                    If Not dr("Cd_KardexBaixa") Is DBNull.Value Then
                        .CdKardexBaixa = dr("Cd_KardexBaixa")
                    Else
                        .CdKardexBaixa = 0
                    End If
                    If Not dr("Cd_KardexEntrada") Is DBNull.Value Then
                        .CdKardexEntrada = dr("Cd_KardexEntrada")
                    Else
                        .CdKardexEntrada = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Cd_ProdutoBaixa") Is DBNull.Value Then
                        .CdProdutoBaixa = dr("Cd_ProdutoBaixa")
                    Else
                        .CdProdutoBaixa = 0
                    End If
                    If Not dr("Cd_ProdutoEntrada") Is DBNull.Value Then
                        .CdProdutoEntrada = dr("Cd_ProdutoEntrada")
                    Else
                        .CdProdutoEntrada = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_Transferencia") Is DBNull.Value Then
                        .NoTransferencia = dr("No_Transferencia")
                    Else
                        .NoTransferencia = 0
                    End If
                    If Not dr("Qt_UnidadeBaixa") Is DBNull.Value Then
                        .QtUnidadeBaixa = dr("Qt_UnidadeBaixa")
                    Else
                        .QtUnidadeBaixa = 0.0
                    End If
                    If Not dr("Qt_UnidadeEntrada") Is DBNull.Value Then
                        .QtUnidadeEntrada = dr("Qt_UnidadeEntrada")
                    Else
                        .QtUnidadeEntrada = 0.0
                    End If
                    If Not dr("Nm_ProdutoBaixa") Is DBNull.Value Then
                        .NmProdutoBaixa = dr("Nm_ProdutoBaixa")
                    Else
                        .NmProdutoBaixa = String.Empty
                    End If
                    If Not dr("Nm_ProdutoEntrada") Is DBNull.Value Then
                        .NmProdutoEntrada = dr("Nm_ProdutoEntrada")
                    Else
                        .NmProdutoEntrada = String.Empty
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try

        Return ItemTransfEmbalagemBO
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Only items whose FoiAtualizado is True are written, each through
    ''' its own _salvar on this class's BDados; untouched items are skipped. An empty list opens and
    ''' completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef ItemTransfEmbalagemBO As List(Of ItemTransfEmbalagemBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission connection is closed before the scope starts and reopened inside it.
            ' The connection used for the writes is therefore opened under the new ambient
            ' transaction, where providers that support System.Transactions enlist it.
            BDados.FecharConexao()
            ' RequiresNew gives this batch its own transaction even when the caller is already
            ' inside one, so it neither joins the outer work nor is undone by an outer rollback.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ItemTransfEmbalagem In ItemTransfEmbalagemBO
                    If ItemTransfEmbalagem.FoiAtualizado Then
                        ' Rebinds the item to this BDados, overriding whatever connection it was
                        ' created with, before it writes.
                        ItemTransfEmbalagem.DefinirBDados(BDados)
                        ItemTransfEmbalagem._salvar()
                    End If
                Next
                ' Reached only when every _salvar has returned. An exception skips it, and
                ' disposing a scope that was not completed rolls back all writes made by this
                ' call.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item save inside its own new transaction; unlike the list overload, it calls _salvar
    ''' without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Binds the item to the connection opened inside the scope before _salvar runs.
                ItemTransfEmbalagemBO.DefinirBDados(BDados)
                ItemTransfEmbalagemBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Creating a blank BO needs the Alterar permission, not Incluir. The return value is computed
    ''' before the Finally closes the connection, and the BO keeps a reference to BDados for later
    ''' calls.
    ''' </summary>
    Public Function Novo() As ItemTransfEmbalagemBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ItemTransfEmbalagemBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one item with no TransactionScope opened here and returns the Integer from the BO's
    ''' _incluir unchanged.
    ''' </summary>
    Public Function Incluir(ByRef ItemTransfEmbalagem As ItemTransfEmbalagemBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The item is bound to the connection just opened so _incluir runs on it before the
            ' Finally closes it.
            ItemTransfEmbalagem.DefinirBDados(BDados)
            Return ItemTransfEmbalagem._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one item through _alterar on this connection. Unlike Salvar, it opens no
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ItemTransfEmbalagem As ItemTransfEmbalagemBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ItemTransfEmbalagem.DefinirBDados(BDados)
            ItemTransfEmbalagem._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction. If
    ''' any _excluir fails, the scope is left uncompleted and none of this call's deletes are
    ''' committed.
    ''' </summary>
    Public Sub Excluir(ByRef ItemTransfEmbalagemBO As List(Of ItemTransfEmbalagemBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ItemTransfEmbalagem In ItemTransfEmbalagemBO

                    ItemTransfEmbalagem.DefinirBDados(BDados)
                    ItemTransfEmbalagem._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete that follows the same order as the list overload: close, open a scope,
    ''' reopen.
    ''' </summary>
    Public Sub Excluir(ByRef ItemTransfEmbalagemBO As ItemTransfEmbalagemBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ItemTransfEmbalagemBO.DefinirBDados(BDados)
                ItemTransfEmbalagemBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Maps an operation name to a permission. The recognised names are Consultar, Incluir,
    ''' Alterar, Excluir and Impremir, and each returns True. Any other name throws
    ''' ErroGenericoException instead of returning False. The user is first looked up through
    ''' Contexto._obterUsuario with usuarioVO and BDados, which is why the public callers open
    ''' BDados before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts False, so a case that did not set it would deny the operation.
        Dim permitido As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                permitido = True
            Case "Incluir"
                permitido = True
            Case "Alterar"
                permitido = True
            Case "Excluir"
                permitido = True
            Case "Impremir"
                permitido = True
            Case Else
                ' Unknown operation names fail here with the name in the message, including
                ' misspellings of the names above.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return permitido
    End Function


End Class
