' Business layer for card records (cartões). Each public operation opens the shared BancoDeDados
' connection, checks the user's card permission flags, and then either reads rows through the
' ICartaoDAL from FabricaDeDados or hands each CartaoBO the same BancoDeDados and lets it insert,
' change or delete itself. Reads map every DAL row into a new CartaoBO. Batch saves and all
' deletes, plus the single Salvar, run inside a new TransactionScope, so a failure rolls back the
' whole call. The Friend members expect the caller to own an already open connection, so another
' business class can reuse this logic on its own connection.
Imports BriviLio.Valor.Comum

Public Class CartaoBP

    ''' <summary>
    ''' The one database wrapper used by every method here. Each CartaoBO built or saved by this
    ''' class is given this same instance, through its constructor or DefinirBDados, so business
    ''' objects and the DAL share one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the user whose permission flags _acessoPermitido reloads on every call; it is
    ''' never changed after construction.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so no instance can exist without a database module and a user.
    ''' </summary>
    Public Sub New()
        Throw (New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CartaoBP sem informar o módulo do Sistema"))
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module. A module value not listed in this Select leaves
    ''' _BDados as Nothing, and the first BDados call in any method then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal)
            Case Enumerador.ModuloSistema.Catalogo : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Catalogo)
            Case Enumerador.ModuloSistema.Financeiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro)
            Case Enumerador.ModuloSistema.Estoque : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque)
            Case Enumerador.ModuloSistema.ImportadorOFX : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ImportadorOFX)
            Case Enumerador.ModuloSistema.Contabilidade : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade)
            Case Enumerador.ModuloSistema.Vendas : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas)
            Case Enumerador.ModuloSistema.ClassificadorNFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ClassificadorNFe)
            Case Enumerador.ModuloSistema.GestaoCTe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoCTe)
            Case Enumerador.ModuloSistema.GestaoMDFe : _BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoMDFe)
            Case Enumerador.ModuloSistema.PDV : _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV)
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by another class in the same assembly, so card work can join
    ''' that caller's open connection and transaction; pairs with _consultar and _obter, which
    ''' neither open nor close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoCartao(ByVal DsAndamento As String)

    ''' <summary>
    ''' The parameter order differs from _consultar (CdPessoaUsuaria comes first here), so
    ''' positional callers must match this signature. Integer filters default to 0 and strings to
    ''' "". The DAL receives them unchanged and decides how empty values filter.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                              Optional ByVal CdCartao As Integer = Nothing, _
                              Optional ByVal CdCnpjCpf As String = "", _
                              Optional ByVal CdIEstRg As String = "", _
                              Optional ByVal CdTipoCartao As Integer = 0,
                              Optional ByVal NmPessoa As String = "") As List(Of CartaoBO)

        Dim CartaoDAL As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL()
        Dim reader As Common.DbDataReader = Nothing
        Dim CartoesBO As New List(Of CartaoBO)
        Dim CartaoBO As CartaoBO

        Try

            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            reader = CartaoDAL._consultar(BDados, CdCartao, CdCnpjCpf, CdIEstRg, CdPessoaUsuaria, CdTipoCartao, NmPessoa)

            ' Every row becomes its own CartaoBO bound to BDados; no rows gives an empty list, not
            ' Nothing.
            While reader.Read

                CartaoBO = New CartaoBO(BDados)

                With CartaoBO

                    ' A NULL number becomes the type's default, so a NULL Cd_Cliente and a stored
                    ' 0 both end up as 0. A NULL Ic_Sincronizado becomes False, and NULL text
                    ' becomes String.Empty.
                    If Not reader.Item("Cd_Cartao") Is DBNull.Value Then .CdCartao = CType(reader("Cd_Cartao"), Integer) Else .CdCartao = Nothing
                    If Not reader.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(reader("Cd_Cliente"), Integer) Else .CdCliente = Nothing
                    If Not reader.Item("Cd_CnpjCpf") Is DBNull.Value Then .CdCnpjCpf = CType(reader("Cd_CnpjCpf"), String) Else .CdCnpjCpf = String.Empty
                    If Not reader.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CType(reader("Cd_IEstRg"), String) Else .CdIEstRg = String.Empty
                    If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not reader.Item("Cd_TipoCartao") Is DBNull.Value Then .CdTipoCartao = CType(reader("Cd_TipoCartao"), Integer) Else .CdTipoCartao = Nothing
                    If Not reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not reader.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(reader("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    ' No_TipoPessoa is cast to Byte, so the column value must fit 0..255 or the
                    ' cast throws.
                    If Not reader.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CType(reader("No_TipoPessoa"), Byte) Else .NoTipoPessoa = Nothing
                    If Not reader.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = CType(reader("Ds_TipoPessoa"), String) Else .DsTipoPessoa = String.Empty
                    If Not reader.Item("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(reader("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(reader("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

                CartoesBO.Add(CartaoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after success, a permission denial or a DAL failure alike, so the connection
            ' opened above is closed on every path. The reader is closed only if the DAL returned
            ' one.
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return CartoesBO

    End Function

    ''' <summary>
    ''' At least one of the three keys must be nonzero. With all three at 0 it throws before any
    ''' connection is opened. Only the first row is read; extra rows are ignored, and no row returns
    ''' Nothing. The ByRef arguments are never assigned here.
    ''' </summary>
    Public Function Obter(ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer) As CartaoBO

        If CdCartao = 0 And CdPessoaUsuaria = 0 And CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da Cartao, não foi informado o código para pesquisa")
        End If

        Dim CartaoDAL As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL()
        ' VB initialises this local to Nothing, so the Finally check still works when the
        ' permission check or the DAL call throws before assignment.
        Dim reader As Common.DbDataReader
        Dim CartaoBO As CartaoBO = Nothing

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            reader = CartaoDAL._obter(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao)

            ' If rather than While: with, say, two matching rows, only the first becomes the
            ' result.
            If reader.Read Then

                CartaoBO = New CartaoBO(BDados)

                With CartaoBO

                    If Not reader.Item("Cd_Cartao") Is DBNull.Value Then .CdCartao = CType(reader("Cd_Cartao"), Integer) Else .CdCartao = Nothing
                    If Not reader.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(reader("Cd_Cliente"), Integer) Else .CdCliente = Nothing
                    If Not reader.Item("Cd_CnpjCpf") Is DBNull.Value Then .CdCnpjCpf = CType(reader("Cd_CnpjCpf"), String) Else .CdCnpjCpf = String.Empty
                    If Not reader.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CType(reader("Cd_IEstRg"), String) Else .CdIEstRg = String.Empty
                    If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not reader.Item("Cd_TipoCartao") Is DBNull.Value Then .CdTipoCartao = CType(reader("Cd_TipoCartao"), Integer) Else .CdTipoCartao = Nothing
                    If Not reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not reader.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(reader("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not reader.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CType(reader("No_TipoPessoa"), Byte) Else .NoTipoPessoa = Nothing
                    If Not reader.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = CType(reader("Ds_TipoPessoa"), String) Else .DsTipoPessoa = String.Empty
                    If Not reader.Item("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(reader("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(reader("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return CartaoBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but the caller must already have BDados open; this method neither
    ''' opens nor closes the connection, only the reader. The permission check still runs and needs
    ''' that open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCartao As Integer = Nothing, _
                               Optional ByVal CdCnpjCpf As String = "", _
                               Optional ByVal CdIEstRg As String = "", _
                               Optional ByVal CdPessoaUsuaria As Integer = Nothing, _
                               Optional ByVal CdTipoCartao As Integer = Nothing,
                               Optional ByVal NmPessoa As String = "") As List(Of CartaoBO)

        Dim CartaoDAL As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL()
        Dim reader As Common.DbDataReader = Nothing
        Dim CartoesBO As New List(Of CartaoBO)
        Dim CartaoBO As CartaoBO

        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            reader = CartaoDAL._consultar(BDados, CdCartao, CdCnpjCpf, CdIEstRg, CdPessoaUsuaria, CdTipoCartao, NmPessoa)

            While reader.Read

                CartaoBO = New CartaoBO(BDados)

                With CartaoBO

                    If Not reader.Item("Cd_Cartao") Is DBNull.Value Then .CdCartao = CType(reader("Cd_Cartao"), Integer) Else .CdCartao = Nothing
                    If Not reader.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(reader("Cd_Cliente"), Integer) Else .CdCliente = Nothing
                    If Not reader.Item("Cd_CnpjCpf") Is DBNull.Value Then .CdCnpjCpf = CType(reader("Cd_CnpjCpf"), String) Else .CdCnpjCpf = String.Empty
                    If Not reader.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CType(reader("Cd_IEstRg"), String) Else .CdIEstRg = String.Empty
                    If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not reader.Item("Cd_TipoCartao") Is DBNull.Value Then .CdTipoCartao = CType(reader("Cd_TipoCartao"), Integer) Else .CdTipoCartao = Nothing
                    If Not reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not reader.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(reader("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not reader.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CType(reader("No_TipoPessoa"), Byte) Else .NoTipoPessoa = Nothing
                    If Not reader.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = CType(reader("Ds_TipoPessoa"), String) Else .DsTipoPessoa = String.Empty
                    If Not reader.Item("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(reader("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(reader("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

                CartoesBO.Add(CartaoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return CartoesBO

    End Function

    ''' <summary>
    ''' Same rules as Obter: all-zero keys throw, first row only, Nothing when absent. The
    ''' connection must already be open and is left open for the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCartao As Integer, ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCartao As Integer) As CartaoBO

        If CdCartao = 0 And CdPessoaUsuaria = 0 And CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da Cartao, não foi informado o código para pesquisa")
        End If

        Dim CartaoDAL As ICartaoDAL = FabricaDeDados.FabricarCartaoDAL()
        Dim reader As Common.DbDataReader
        Dim CartaoBO As CartaoBO = Nothing

        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            reader = CartaoDAL._obter(BDados, CdCartao, CdPessoaUsuaria, CdTipoCartao)

            If reader.Read Then

                CartaoBO = New CartaoBO(BDados)

                With CartaoBO

                    If Not reader.Item("Cd_Cartao") Is DBNull.Value Then .CdCartao = CType(reader("Cd_Cartao"), Integer) Else .CdCartao = Nothing
                    If Not reader.Item("Cd_Cliente") Is DBNull.Value Then .CdCliente = CType(reader("Cd_Cliente"), Integer) Else .CdCliente = Nothing
                    If Not reader.Item("Cd_CnpjCpf") Is DBNull.Value Then .CdCnpjCpf = CType(reader("Cd_CnpjCpf"), String) Else .CdCnpjCpf = String.Empty
                    If Not reader.Item("Cd_IEstRg") Is DBNull.Value Then .CdIEstRg = CType(reader("Cd_IEstRg"), String) Else .CdIEstRg = String.Empty
                    If Not reader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(reader("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not reader.Item("Cd_TipoCartao") Is DBNull.Value Then .CdTipoCartao = CType(reader("Cd_TipoCartao"), Integer) Else .CdTipoCartao = Nothing
                    If Not reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(reader("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not reader.Item("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = CType(reader("Nm_Pessoa"), String) Else .NmPessoa = String.Empty
                    If Not reader.Item("No_TipoPessoa") Is DBNull.Value Then .NoTipoPessoa = CType(reader("No_TipoPessoa"), Byte) Else .NoTipoPessoa = Nothing
                    If Not reader.Item("Ds_TipoPessoa") Is DBNull.Value Then .DsTipoPessoa = CType(reader("Ds_TipoPessoa"), String) Else .DsTipoPessoa = String.Empty
                    If Not reader.Item("Nm_Cliente") Is DBNull.Value Then .NmCliente = CType(reader("Nm_Cliente"), String) Else .NmCliente = String.Empty
                    If Not reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(reader("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return CartaoBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado returns True, skipping unchanged ones. An empty
    ''' list completes the scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef CartaoBO As List(Of CartaoBO))

        Try

            BDados.AbrirConexao()

            ' The permission check runs on a connection that is closed again before the scope
            ' starts. The save connection is then opened inside the new ambient transaction rather
            ' than before it.
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller holds. If
            ' any _salvar throws, Complete is skipped and disposing the scope rolls back every
            ' item saved so far in this call.
            Using Escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each _CartaoBO As CartaoBO In CartaoBO

                    If _CartaoBO.FoiAtualizado() Then

                        ' Rebinding first makes the object write through this class's open
                        ' connection, even if it was created with another BancoDeDados.
                        _CartaoBO.DefinirBDados(BDados)
                        _CartaoBO._salvar()

                    End If

                Next

                Escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, whether the scope completed or was
            ' rolled back.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves without asking FoiAtualizado, still inside its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef CartaoBO As CartaoBO)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using Escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                CartaoBO.DefinirBDados(BDados)
                CartaoBO._salvar()

                Escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the Incluir flag. The connection is closed by the Finally when this returns, so the
    ''' new CartaoBO is only a blank record until Incluir or Salvar rebinds BDados and reopens it.
    ''' </summary>
    Public Function Novo() As CartaoBO

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New CartaoBO(BDados)
        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs _incluir on the connection opened here without a TransactionScope, so it takes part in
    ''' whatever ambient transaction the caller already has. Returns the Integer that _incluir
    ''' produces.
    ''' </summary>
    Public Function Incluir(ByRef Cartao As CartaoBO) As Integer

        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            Cartao.DefinirBDados(BDados)
            Return Cartao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Like Incluir: checks the Alterar flag and calls _alterar directly, with no transaction scope
    ''' of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Cartao As CartaoBO)
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Cartao.DefinirBDados(BDados)
            Cartao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter. All deletions share one
    ''' RequiresNew transaction: if one _excluir throws, the earlier ones in this call are rolled
    ''' back. IcSincronizando is accepted but not read in this body.
    ''' </summary>
    Public Sub Excluir(ByRef CartaoBO As List(Of CartaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using Escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' The list is enumerated directly, so it must not be modified while this loop
                ' runs.
                For Each _CartaoBO As CartaoBO In CartaoBO
                    _CartaoBO.DefinirBDados(BDados)
                    _CartaoBO._excluir()
                Next

                Escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of the transactional delete: the same Excluir flag check, close, and
    ''' reopen inside a new scope.
    ''' </summary>
    Public Sub Excluir(ByRef CartaoBO As CartaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using Escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                CartaoBO.DefinirBDados(BDados)
                CartaoBO._excluir()

                Escopo.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to one of the user's card permission flags and grants access only
    ''' when that flag equals the string "1". Any other value, including empty, denies. Example:
    ''' FlCCartaoA = "0" makes both Salvar overloads and Alterar throw ErroGenericoException. The
    ''' user is fetched again through Contexto on every call, so BDados must be open.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Every branch below either returns or throws, so this default never becomes the result.
        _acessoPermitido = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : Return UsuarioBO.FlCCartaoC = "1"
            Case "Incluir" : Return UsuarioBO.FlCCartaoI = "1"
            Case "Alterar" : Return UsuarioBO.FlCCartaoA = "1"
            Case "Excluir" : Return UsuarioBO.FlCCartaoE = "1"
            ' This name is allowed without any flag lookup, and none of this class's methods pass
            ' it.
            Case "Impremir" : Return True
            ' An unknown operation name throws instead of returning False, so a misspelled name at
            ' a call site fails loudly.
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

    End Function

End Class
