''' <summary>
''' Acts as the business layer for ItemInsumoProducaoBO records. It checks permissions, opens and
''' closes the database connection, gets readers from the DAL built by FabricaDeDados, copies their
''' rows into BO objects, and gives BDados to each BO before that BO saves, inserts, alters or
''' deletes itself. Each public method owns the connection: it opens BDados, calls _acessoPermitido,
''' does its work and closes BDados in Finally. The Friend methods _consultar and _obter do the same
''' reads without opening or closing anything, for callers that already hold BDados open. Save and
''' delete run inside a new TransactionScope, which completes only after every item's call has
''' returned.
''' </summary>
Public Class ItemInsumoProducaoBP

    ''' <summary>
    ''' Set by one of the constructors and used by every operation; the same instance is passed to
    ''' each BO this class creates or receives.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Only read by _acessoPermitido, which passes it to Contexto._obterUsuario together with
    ''' BDados.
    ''' </summary>
    Dim _usuarioVO As Comum.UsuarioVO

#Region "Construtores"

    ''' <summary>
    ''' Construtor padrão da classe BP
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module and a user, or through the
        ' Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemInsumoProducaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module. For a module value not named in the Select
    ''' Case, no branch runs and _BDados stays Nothing, so the first AbrirConexao call on such an
    ''' instance would fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorVBS
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.ValorVBS, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.ValorTMS
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.ValorTMS, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.ValorWEB
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.ValorWEB, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.SAC
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.SAC, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.BPE
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.BPE, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.NFCe, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.ControlePonto
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.ControlePonto, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.PDV, DsConexao:="")
            Case Comum.Enumerador.ModuloSistema.SPE
                _BDados = New BancoDeDados(NoModuloSistema:=Comum.Enumerador.ModuloSistema.SPE, DsConexao:="")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Stores the caller's BancoDeDados reference instead of creating one, so this object uses the
    ''' same database object as the code that built it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Inicialização da classe"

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

#End Region

#Region "Eventos"

    Public Delegate Sub AndamentoItemInsumoProducaoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoItemInsumoProducao As AndamentoItemInsumoProducaoEventHandler

#End Region

#Region "Consultar"

    ''' <summary>
    ''' Consultar uma ItemInsumoProducao no Sistema.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da Pessoa</param> 
    ''' <param name="CdProducaoProduto">Código da Produção</param> 
    ''' <param name="CdProduto">Codigo do Produto</param> 
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdProducaoProduto As Integer = 0,
                              Optional ByVal CdProduto As Integer = 0) As List(Of ItemInsumoProducaoBO)

        ' The DAL only returns a reader; it is given BDados so the query runs on this class's
        ' connection.
        Dim _ItemInsumoProducaoDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL
        Dim drItemInsumoProducao As Common.DbDataReader = Nothing
        Dim itemList As New List(Of ItemInsumoProducaoBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            ' Zero in a parameter is its default value; what the DAL does with a zero filter is
            ' decided there.
            drItemInsumoProducao = _ItemInsumoProducaoDAL._consultar(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            ' Creates one BO per row, in reader order. With no rows the loop never runs and an
            ' empty list is returned, never Nothing.
            While drItemInsumoProducao.Read

                Dim itemPesquisado As New ItemInsumoProducaoBO(BDados)
                With itemPesquisado

                    ' Each column is mapped the same way: a DBNull becomes 0, or String.Empty for
                    ' Nm_Produto, so a NULL cannot be told apart from a real zero. For example, a
                    ' row with Qt_Unidade NULL and Cd_Produto 7 yields QtUnidade 0 and CdProduto
                    ' 7.
                    If drItemInsumoProducao("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = CInt(drItemInsumoProducao("Cd_Kardex")) Else .CdKardex = 0
                    If drItemInsumoProducao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drItemInsumoProducao("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drItemInsumoProducao("Cd_ProducaoProduto") IsNot DBNull.Value Then .CdProducaoProduto = CInt(drItemInsumoProducao("Cd_ProducaoProduto")) Else .CdProducaoProduto = 0
                    If drItemInsumoProducao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drItemInsumoProducao("Cd_Produto")) Else .CdProduto = 0
                    If drItemInsumoProducao("Cd_ProdutoProduzido") IsNot DBNull.Value Then .CdProdutoProduzido = CInt(drItemInsumoProducao("Cd_ProdutoProduzido")) Else .CdProdutoProduzido = 0
                    ' Ic_Sincronizado is converted with CInt into a numeric property, not a
                    ' Boolean.
                    If drItemInsumoProducao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(drItemInsumoProducao("Ic_Sincronizado")) Else .IcSincronizado = 0
                    If drItemInsumoProducao("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(drItemInsumoProducao("Qt_Unidade")) Else .QtUnidade = 0
                    If drItemInsumoProducao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drItemInsumoProducao("Nm_Produto")) Else .NmProduto = String.Empty
                    If drItemInsumoProducao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drItemInsumoProducao("No_CheckSum")) Else .NoCheckSum = 0

                End With

                itemList.Add(itemPesquisado)
            End While

        Catch ex As Exception
            ' Any failure, including a refused permission, leaves the method through here after
            ' Finally has run.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is always released,
            ' even when the reader was never created.
            BDados.FecharConexao()
            If drItemInsumoProducao IsNot Nothing Then drItemInsumoProducao.Close()
        End Try

        Return itemList

    End Function

    ''' <summary>
    ''' Consultar uma ItemInsumoProducao no Sistema.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da Pessoa</param> 
    ''' <param name="CdProducaoProduto">Código da Produção</param>
    ''' <param name="CdProduto">Codigo do Produto</param> 
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdProducaoProduto As Integer,
                          ByRef CdProduto As Integer) As ItemInsumoProducaoBO

        ' Rejects the call only when all three keys are zero. Obter(0, 5, 0) goes on to the DAL,
        ' while Obter(0, 0, 0) throws before any connection is opened. And evaluates all three
        ' comparisons, which has no effect on plain integers.
        If CdPessoaUsuaria = 0 And CdProducaoProduto = 0 And CdProduto = 0 Then Throw New Exception("Erro na consulta da ItemInsumoProducao, não foi informado o código para pesquisa")

        Dim _ItemInsumoProducaoDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL
        Dim drItemInsumoProducao As Common.DbDataReader
        Dim itemPesquisado As ItemInsumoProducaoBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            drItemInsumoProducao = _ItemInsumoProducaoDAL._obter(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            ' Only the first row is read. Any further rows from the DAL are ignored, and with no
            ' row the method returns Nothing.
            If drItemInsumoProducao.Read Then

                Dim _itemInsumoProducao As New ItemInsumoProducaoBO(BDados)
                With _itemInsumoProducao

                    If drItemInsumoProducao("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = CInt(drItemInsumoProducao("Cd_Kardex")) Else .CdKardex = 0
                    If drItemInsumoProducao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drItemInsumoProducao("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drItemInsumoProducao("Cd_ProducaoProduto") IsNot DBNull.Value Then .CdProducaoProduto = CInt(drItemInsumoProducao("Cd_ProducaoProduto")) Else .CdProducaoProduto = 0
                    If drItemInsumoProducao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drItemInsumoProducao("Cd_Produto")) Else .CdProduto = 0
                    If drItemInsumoProducao("Cd_ProdutoProduzido") IsNot DBNull.Value Then .CdProdutoProduzido = CInt(drItemInsumoProducao("Cd_ProdutoProduzido")) Else .CdProdutoProduzido = 0
                    If drItemInsumoProducao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(drItemInsumoProducao("Ic_Sincronizado")) Else .IcSincronizado = 0
                    If drItemInsumoProducao("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(drItemInsumoProducao("Qt_Unidade")) Else .QtUnidade = 0
                    If drItemInsumoProducao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drItemInsumoProducao("Nm_Produto")) Else .NmProduto = String.Empty
                    If drItemInsumoProducao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drItemInsumoProducao("No_CheckSum")) Else .NoCheckSum = 0

                End With

                itemPesquisado = _itemInsumoProducao
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            ' The reader is closed here only when _obter returned one; if an earlier step threw,
            ' drItemInsumoProducao is still Nothing.
            If drItemInsumoProducao IsNot Nothing Then drItemInsumoProducao.Close()
        End Try

        Return itemPesquisado

    End Function

    ''' <summary>
    ''' Consultar uma ItemInsumoProducao no Sistema.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da Pessoa</param> 
    ''' <param name="CdProducaoProduto">Código da Produção</param> 
    ''' <param name="CdProduto">Codigo do Produto</param> 
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal CdProducaoProduto As Integer = 0,
                               Optional ByVal CdProduto As Integer = 0) As List(Of ItemInsumoProducaoBO)

        ' Same read as Consultar, but it neither opens nor closes BDados, so the caller must
        ' manage the connection around this call.
        Dim _ItemInsumoProducaoDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL
        Dim drItemInsumoProducao As Common.DbDataReader = Nothing
        Dim itemList As New List(Of ItemInsumoProducaoBO)

        Try

            If Not _acessoPermitido("Consultar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            drItemInsumoProducao = _ItemInsumoProducaoDAL._consultar(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            While drItemInsumoProducao.Read

                Dim itemPesquisado As New ItemInsumoProducaoBO(BDados)
                With itemPesquisado

                    If drItemInsumoProducao("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = CInt(drItemInsumoProducao("Cd_Kardex")) Else .CdKardex = 0
                    If drItemInsumoProducao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drItemInsumoProducao("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drItemInsumoProducao("Cd_ProducaoProduto") IsNot DBNull.Value Then .CdProducaoProduto = CInt(drItemInsumoProducao("Cd_ProducaoProduto")) Else .CdProducaoProduto = 0
                    If drItemInsumoProducao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drItemInsumoProducao("Cd_Produto")) Else .CdProduto = 0
                    If drItemInsumoProducao("Cd_ProdutoProduzido") IsNot DBNull.Value Then .CdProdutoProduzido = CInt(drItemInsumoProducao("Cd_ProdutoProduzido")) Else .CdProdutoProduzido = 0
                    If drItemInsumoProducao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(drItemInsumoProducao("Ic_Sincronizado")) Else .IcSincronizado = 0
                    If drItemInsumoProducao("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(drItemInsumoProducao("Qt_Unidade")) Else .QtUnidade = 0
                    If drItemInsumoProducao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drItemInsumoProducao("Nm_Produto")) Else .NmProduto = String.Empty
                    If drItemInsumoProducao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drItemInsumoProducao("No_CheckSum")) Else .NoCheckSum = 0

                End With

                itemList.Add(itemPesquisado)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If drItemInsumoProducao IsNot Nothing Then drItemInsumoProducao.Close()
        End Try

        Return itemList

    End Function

    ''' <summary>
    ''' Consultar uma ItemInsumoProducao no Sistema.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Codigo da Pessoa</param>
    ''' <param name="CdProducaoProduto">Código da Produção</param>
    ''' <param name="CdProduto">Codigo do Produto</param> 
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef CdProducaoProduto As Integer,
                           ByRef CdProduto As Integer) As ItemInsumoProducaoBO

        ' Same key rule as Obter: at least one of the three codes must be non-zero.
        If CdPessoaUsuaria = 0 And CdProducaoProduto = 0 And CdProduto = 0 Then Throw New Exception("Erro na consulta da ItemInsumoProducao, não foi informado o código para pesquisa")

        Dim _ItemInsumoProducaoDAL As IItemInsumoProducaoDAL = FabricaDeDados.FabricarItemInsumoProducaoDAL
        Dim drItemInsumoProducao As Common.DbDataReader
        Dim itemPesquisado As ItemInsumoProducaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para consultar")

            ' Runs on whatever connection state BDados already has, because this Friend version
            ' does not call AbrirConexao.
            drItemInsumoProducao = _ItemInsumoProducaoDAL._obter(BDados, CdPessoaUsuaria, CdProducaoProduto, CdProduto)

            If drItemInsumoProducao.Read Then

                Dim _itemInsumoProducao As New ItemInsumoProducaoBO(BDados)
                With _itemInsumoProducao

                    If drItemInsumoProducao("Cd_Kardex") IsNot DBNull.Value Then .CdKardex = CInt(drItemInsumoProducao("Cd_Kardex")) Else .CdKardex = 0
                    If drItemInsumoProducao("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(drItemInsumoProducao("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If drItemInsumoProducao("Cd_ProducaoProduto") IsNot DBNull.Value Then .CdProducaoProduto = CInt(drItemInsumoProducao("Cd_ProducaoProduto")) Else .CdProducaoProduto = 0
                    If drItemInsumoProducao("Cd_Produto") IsNot DBNull.Value Then .CdProduto = CInt(drItemInsumoProducao("Cd_Produto")) Else .CdProduto = 0
                    If drItemInsumoProducao("Cd_ProdutoProduzido") IsNot DBNull.Value Then .CdProdutoProduzido = CInt(drItemInsumoProducao("Cd_ProdutoProduzido")) Else .CdProdutoProduzido = 0
                    If drItemInsumoProducao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CInt(drItemInsumoProducao("Ic_Sincronizado")) Else .IcSincronizado = 0
                    If drItemInsumoProducao("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = CDec(drItemInsumoProducao("Qt_Unidade")) Else .QtUnidade = 0
                    If drItemInsumoProducao("Nm_Produto") IsNot DBNull.Value Then .NmProduto = CStr(drItemInsumoProducao("Nm_Produto")) Else .NmProduto = String.Empty
                    If drItemInsumoProducao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(drItemInsumoProducao("No_CheckSum")) Else .NoCheckSum = 0

                End With

                itemPesquisado = _itemInsumoProducao
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drItemInsumoProducao IsNot Nothing Then drItemInsumoProducao.Close()
        End Try

        Return itemPesquisado

    End Function


#End Region

#Region "Salvar"

    ''' <summary>
    ''' Salvar ItemInsumoProducao
    ''' </summary>
    Public Sub Salvar(ByRef ItemInsumoProducaoBO As List(Of ItemInsumoProducaoBO))

        Try
            BDados.AbrirConexao()
            ' The permission check runs on its own short connection, which is closed before the
            ' transaction scope starts. As a result, only the connection opened inside the scope
            ' is the one used while the scope is active.
            If Not _acessoPermitido("Alterar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one. If any _salvar
            ' throws, Complete is skipped and disposing the scope ends the transaction without
            ' committing it.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each itemInsumoProducao In ItemInsumoProducaoBO
                    ' Only items whose FoiAtualizado is True are passed to _salvar. An empty list,
                    ' or one with no changed items, just completes an empty scope.
                    If itemInsumoProducao.FoiAtualizado Then
                        ' Hands the item this class's BDados before it saves itself, so the item
                        ' works on the connection opened inside the scope.
                        itemInsumoProducao.DefinirBDados(BDados)
                        itemInsumoProducao._salvar()
                    End If
                Next

                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar ItemInsumoProducao
    ''' </summary>
    Public Sub Salvar(ByRef ItemInsumoProducaoBO As ItemInsumoProducaoBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para salvar")
            ' Same order as the list overload: check permission on one connection, close it, then
            ' reopen inside the new transaction scope.
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ItemInsumoProducaoBO.DefinirBDados(BDados)
                ItemInsumoProducaoBO._salvar()
                ' Reached only when _salvar returns normally; an exception skips it and leaves the
                ' scope uncommitted.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Incluir, Alterar e Excluir"

    Public Function Novo() As ItemInsumoProducaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The connection is opened only for the permission check. The new BO holds a reference
            ' to BDados, which Finally closes right after this return value is produced.
            Return New ItemInsumoProducaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer the BO's _incluir produces. Unlike Salvar and Excluir, no
    ''' TransactionScope is created here, so the insert runs on the plain connection.
    ''' </summary>
    Public Function Incluir(ByRef ItemInsumoProducao As ItemInsumoProducaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            ItemInsumoProducao.DefinirBDados(BDados)
            Return ItemInsumoProducao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    Public Sub Alterar(ByRef ItemInsumoProducao As ItemInsumoProducaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            ItemInsumoProducao.DefinirBDados(BDados)
            ' Like Incluir, this runs without a TransactionScope, between the open and the close
            ' of this method.
            ItemInsumoProducao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list. Unlike the list version of Salvar, there is no FoiAtualizado
    ''' filter. The transaction scope completes only after the last _excluir returns.
    ''' </summary>
    Public Sub Excluir(ByRef ItemInsumoProducaoBO As List(Of ItemInsumoProducaoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope after the permission check's connection was closed,
                ' following the same pattern as Salvar.
                BDados.AbrirConexao()

                For Each itemInsumoProducao In ItemInsumoProducaoBO
                    itemInsumoProducao.DefinirBDados(BDados)
                    itemInsumoProducao._excluir()
                Next

                Transacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the list Excluir, with the same permission check, then close, then
    ''' reopen inside a new scope.
    ''' </summary>
    Public Sub Excluir(ByRef ItemInsumoProducaoBO As ItemInsumoProducaoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New Valor.ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ItemInsumoProducaoBO.DefinirBDados(BDados)
                ItemInsumoProducaoBO._excluir()

                ' Skipped when _excluir throws, so disposing the scope ends the transaction
                ' without committing it.
                Transacao.Complete()
            End Using


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Looks up the user through Contexto using usuarioVO and BDados, then decides on the method
    ''' name alone. Consultar, Incluir, Alterar, Excluir and Imprimir each return True, and any
    ''' other name throws ErroGenericoException instead of returning False. Callers pass fixed
    ''' strings, so a misspelled name surfaces as that exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        _acessoPermitido = False

        ' Because this lookup is given BDados, each public caller opens the connection before
        ' calling this method.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Imprimir"
                _acessoPermitido = True
            Case Else
                ' dsMetodo and the support hint are joined before String.Format, so the message
                ' reads as the method name followed by the hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function

#End Region

End Class
