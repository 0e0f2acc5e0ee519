' Reads and writes card-brand EDI records through a business layer that holds one BancoDeDados and
' one UsuarioVO for the instance's lifetime. Each public method opens the connection and runs a
' permission check through _acessoPermitido. Reads are then delegated to the IBandeiraCartaoEDIDAL
' from FabricaDeDados, and writes to the BandeiraCartaoEDIBO's own _salvar, _incluir, _alterar or
' _excluir after it is handed BDados. The connection is closed in Finally, and saves and deletions
' that take a list run inside a TransactionScope. The Friend variants skip connection handling and
' leave it to the caller. ObterBandeiraCartaoEDI pulls brands from a Controlador service under a
' system user and stores them locally.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions
Imports System.Data.Common

''' <summary>
''' Bandeira Cartão EDI
''' </summary>
Public Class BandeiraCartaoEDIBP

    ''' <summary>
    ''' Banco de Dados Utilizado
    ''' </summary>
    ''' <remarks></remarks>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Credentials passed to Contexto._obterUsuario in every permission check; set only by the
    ''' constructors and read-only afterwards.
    ''' </summary>
    Private _usuarioVO As UsuarioVO


    Public Event AndamentoBandeiraCartaoEDI(ByVal DsAndamento As String)

    ''' <summary>
    ''' Construtor padrão
    ''' </summary>
    ''' <remarks>Para utilizar informe o módulo do cliente</remarks>
    Public Sub New()
        ' Always throws, so an instance can only be created with a module and a user, which the
        ' other constructors need to choose the database.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BandeiraCartaoEDIBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor informando o módulo Correto
    ''' </summary>
    ''' <param name="NoModuloSistema">Informe o módulo do aplicativo em uso. Ex: Veiculos e não Todos</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument. Any other ModuloSistema value matches no case and leaves _BDados as Nothing,
        ' so the first BDados.AbrirConexao call would raise a NullReferenceException.
        Select Case NoModuloSistema
            Case ModuloSistema.CTe
                _BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.Colaboracao
                _BDados = New BancoDeDados(ModuloSistema.Colaboracao, "")
            Case ModuloSistema.ContasAReceberPagar
                _BDados = New BancoDeDados(ModuloSistema.ContasAReceberPagar, "")
            Case ModuloSistema.Controladoria
                _BDados = New BancoDeDados(ModuloSistema.Controladoria, "")
            Case ModuloSistema.CorpGere
                _BDados = New BancoDeDados(ModuloSistema.CorpGere, "")
            Case ModuloSistema.dfe
                _BDados = New BancoDeDados(ModuloSistema.dfe, "")
            Case ModuloSistema.FaturamentoRefrigerada
                _BDados = New BancoDeDados(ModuloSistema.FaturamentoRefrigerada, "")
            Case ModuloSistema.Fretes
                _BDados = New BancoDeDados(ModuloSistema.Fretes, "")
            Case ModuloSistema.NFe
                _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.Veiculos
                _BDados = New BancoDeDados(ModuloSistema.Veiculos, "")
        End Select



        _usuarioVO = UsuarioVO


    End Sub


    ''' <summary>
    ''' Reuses an existing BancoDeDados instead of creating one, letting code in the same assembly
    ''' run the Friend _consultar and _obter on a connection it already holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Banco de Dados Utilizado
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Usuário utilizado para acessar o Banco de Dados
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get

    End Property


    ''' <summary>
    ''' Consulta a tabela BandeiraCartaoEDI conforme os parâmetros informados.
    ''' </summary>
    ''' <param name="CdBandeiraCartaoEDI">Informe o parâmetro Cd_BandeiraCartaoEDI para realizar o filtro, ou informe -1 caso não queira filtrar por Cd_BandeiraCartaoEDI.</param>
    ''' <returns>Retorna uma System.Collections.Generic.List(Of BandeiraCartaoEDIBO) carregado com as informações conforme o filtro.</returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal NmBandeiraCartaoEDI As String = "") As List(Of BandeiraCartaoEDIBO)
        ' The connection is opened before the permission check, which passes BDados to
        ' Contexto._obterUsuario. Each reader row becomes a BandeiraCartaoEDIBO bound to BDados,
        ' and no rows gives an empty list rather than Nothing.
        Dim _BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL
        Dim _Dr As DbDataReader = Nothing
        Dim _lBandeiraCartaoEDIBO As New List(Of BandeiraCartaoEDIBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _BandeiraCartaoEDIDAL._consultar(BDados, CdBandeiraCartaoEDI, NmBandeiraCartaoEDI)
            While _Dr.Read
                Dim _BandeiraCartaoEDIBO As New BandeiraCartaoEDIBO(BDados)
                With _BandeiraCartaoEDIBO
                    ' Each column is tested against DBNull.Value before assignment, because
                    ' converting DBNull to these typed properties would throw. A row with
                    ' Nm_BandeiraCartaoEDI and No_CheckSum both NULL yields NmBandeiraCartaoEDI =
                    ' String.Empty and NoCheckSum = 0.
                    If Not _Dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
                        .CdBandeiraCartaoEDI = _Dr.Item("Cd_BandeiraCartaoEDI")
                    Else
                        .CdBandeiraCartaoEDI = 0
                    End If
                    ' Ic_Sincronizado falls back to False and the key above to 0 when NULL, so a
                    ' key of 0 can come from either a stored 0 or a NULL.
                    If Not _Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _Dr.Item("Nm_BandeiraCartaoEDI") Is DBNull.Value Then
                        .NmBandeiraCartaoEDI = _Dr.Item("Nm_BandeiraCartaoEDI")
                    Else
                        .NmBandeiraCartaoEDI = String.Empty
                    End If
                    If Not _Dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lBandeiraCartaoEDIBO.Add(_BandeiraCartaoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the loop finished or threw, closing the connection first and then the
            ' reader.
            BDados.FecharConexao()
            If _Dr IsNot Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _lBandeiraCartaoEDIBO
    End Function
    ''' <summary>
    ''' Consulta a Tabela Bandeira Cartão EDI
    ''' </summary>
    ''' <param name="CdBandeiraCartaoEDI">Chave de consulta</param>
    ''' <returns>Retorna um Objeto preenchido BandeiraCartaoEDIBO caso encontre!</returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdBandeiraCartaoEDI As Integer) As BandeiraCartaoEDIBO
        ' Reads at most one row. The first row from the DAL's _obter becomes the result, and a key
        ' that matches nothing returns Nothing, so callers must test for Nothing. NULL columns get
        ' the same defaults as in Consultar.
        Dim _BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL
        Dim _Dr As DbDataReader
        Dim _lBandeiraCartaoEDIBO As BandeiraCartaoEDIBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _BandeiraCartaoEDIDAL._obter(BDados, CdBandeiraCartaoEDI)
            If _Dr.Read Then
                Dim _BandeiraCartaoEDIBO As New BandeiraCartaoEDIBO(BDados)
                With _BandeiraCartaoEDIBO
                    If Not _Dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
                        .CdBandeiraCartaoEDI = _Dr.Item("Cd_BandeiraCartaoEDI")
                    Else
                        .CdBandeiraCartaoEDI = 0
                    End If
                    If Not _Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _Dr.Item("Nm_BandeiraCartaoEDI") Is DBNull.Value Then
                        .NmBandeiraCartaoEDI = _Dr.Item("Nm_BandeiraCartaoEDI")
                    Else
                        .NmBandeiraCartaoEDI = String.Empty
                    End If
                    If Not _Dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lBandeiraCartaoEDIBO = _BandeiraCartaoEDIBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _Dr IsNot Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _lBandeiraCartaoEDIBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but without AbrirConexao or FecharConexao, so the connection
    ''' state of BDados stays in the caller's hands.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdBandeiraCartaoEDI As Integer = -1, Optional ByVal NmBandeiraCartaoEDI As String = "") As List(Of BandeiraCartaoEDIBO)
        Dim _BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL
        Dim _Dr As DbDataReader = Nothing
        Dim _lBandeiraCartaoEDIBO As New List(Of BandeiraCartaoEDIBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _BandeiraCartaoEDIDAL._consultar(BDados, CdBandeiraCartaoEDI, NmBandeiraCartaoEDI)
            While _Dr.Read
                Dim _BandeiraCartaoEDIBO As New BandeiraCartaoEDIBO(BDados)
                With _BandeiraCartaoEDIBO
                    If Not _Dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
                        .CdBandeiraCartaoEDI = _Dr.Item("Cd_BandeiraCartaoEDI")
                    Else
                        .CdBandeiraCartaoEDI = 0
                    End If
                    If Not _Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _Dr.Item("Nm_BandeiraCartaoEDI") Is DBNull.Value Then
                        .NmBandeiraCartaoEDI = _Dr.Item("Nm_BandeiraCartaoEDI")
                    Else
                        .NmBandeiraCartaoEDI = String.Empty
                    End If
                    If Not _Dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lBandeiraCartaoEDIBO.Add(_BandeiraCartaoEDIBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If _Dr IsNot Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _lBandeiraCartaoEDIBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter: returns the first matching row or Nothing, and closes only the
    ''' reader, leaving the connection as it found it.
    ''' </summary>
    Friend Function _obter(ByRef CdBandeiraCartaoEDI As Integer) As BandeiraCartaoEDIBO
        Dim _BandeiraCartaoEDIDAL As IBandeiraCartaoEDIDAL = FabricaDeDados.FabricarBandeiraCartaoEDIDAL
        Dim _Dr As DbDataReader
        Dim _lBandeiraCartaoEDIBO As BandeiraCartaoEDIBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _Dr = _BandeiraCartaoEDIDAL._obter(BDados, CdBandeiraCartaoEDI)
            If _Dr.Read Then
                Dim _BandeiraCartaoEDIBO As New BandeiraCartaoEDIBO(BDados)
                With _BandeiraCartaoEDIBO
                    If Not _Dr.Item("Cd_BandeiraCartaoEDI") Is DBNull.Value Then
                        .CdBandeiraCartaoEDI = _Dr.Item("Cd_BandeiraCartaoEDI")
                    Else
                        .CdBandeiraCartaoEDI = 0
                    End If
                    If Not _Dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _Dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _Dr.Item("Nm_BandeiraCartaoEDI") Is DBNull.Value Then
                        .NmBandeiraCartaoEDI = _Dr.Item("Nm_BandeiraCartaoEDI")
                    Else
                        .NmBandeiraCartaoEDI = String.Empty
                    End If
                    If Not _Dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _Dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _lBandeiraCartaoEDIBO = _BandeiraCartaoEDIBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _Dr IsNot Nothing Then
                _Dr.Close()
            End If
        End Try
        Return _lBandeiraCartaoEDIBO
    End Function

    ''' <summary>
    ''' Tabela consulta de BandeiraCartaoEDI
    ''' </summary>
    ''' <param name="BandeiraCartaoEDIBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef BandeiraCartaoEDIBO As List(Of BandeiraCartaoEDIBO))
        ' The permission check uses its own connection, which is closed before the
        ' TransactionScope starts and reopened inside it so its work can be enlisted in the new
        ' transaction. RequiresNew makes that transaction independent of any ambient one. If any
        ' _salvar throws, Complete is never reached and disposing the scope rolls the batch back.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item In BandeiraCartaoEDIBO
                    ' Only objects flagged by FoiAtualizado are written. For a list of three where
                    ' one was changed, a single _salvar runs, and an empty list commits an empty
                    ' transaction.
                    If item.FoiAtualizado Then
                        ' Each object is handed this instance's BDados first, so _salvar writes
                        ' through the connection opened inside the scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the Using block disposes the scope.
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed. It closes the connection reopened inside the
            ' scope, or the first one if the permission check threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Tabela consulta de BandeiraCartaoEDI
    ''' </summary>
    ''' <param name="BandeiraCartaoEDIBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO)
        ' Same sequence as the list overload, but for one object, which is saved whether or not
        ' FoiAtualizado is set.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BandeiraCartaoEDIBO.DefinirBDados(BDados)
                BandeiraCartaoEDIBO._salvar()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Obtem um novo(empty) Objeto BandeiraCartaoEDI
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As BandeiraCartaoEDIBO
        ' Checks the Incluir permission and returns an unsaved object bound to BDados. Finally
        ' still closes the connection after the Return value is computed.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New BandeiraCartaoEDIBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inclui um novo Objeto BandeiraCartaoEDIBO
    ''' </summary>
    ''' <returns>Chave primária do registro incluído</returns>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef BandeiraCartaoEDI As BandeiraCartaoEDIBO) As Integer
        ' Runs outside any TransactionScope, unlike Salvar and Excluir. The object is bound to
        ' BDados so that _incluir writes through the connection just opened, and its return value
        ' is passed straight back.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            BandeiraCartaoEDI.DefinirBDados(BDados)
            Return BandeiraCartaoEDI._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Altera um Objeto BandeiraCartaoEDIBO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef BandeiraCartaoEDI As BandeiraCartaoEDIBO)
        ' Updates one object directly on the open connection, with no TransactionScope and
        ' regardless of FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            BandeiraCartaoEDI.DefinirBDados(BDados)
            BandeiraCartaoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um Objeto BandeiraCartaoEDIBO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef BandeiraCartaoEDIBO As List(Of BandeiraCartaoEDIBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike the list Salvar, every item is deleted with no FoiAtualizado filter. If
                ' one _excluir throws, Complete is never reached and the whole deletion rolls
                ' back.
                For Each item In BandeiraCartaoEDIBO
                    item.DefinirBDados(BDados)
                    item._excluir()

                Next
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um Objeto BandeiraCartaoEDIBO
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef BandeiraCartaoEDIBO As BandeiraCartaoEDIBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same close, scope and reopen sequence as the list overload, applied to a single object.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                BandeiraCartaoEDIBO.DefinirBDados(BDados)
                BandeiraCartaoEDIBO._excluir()
                Scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Private _usuarioControladorVO As UsuarioVO

    ''' <summary>
    ''' Builds a UsuarioVO on the first call, with the system user name and password from Constante
    ''' and a fixed controller name, then caches it so later calls return the same object.
    ''' </summary>
    Public Function UsuarioControladorVO() As UsuarioVO
        If _usuarioControladorVO Is Nothing Then
            _usuarioControladorVO = New UsuarioVO
            _usuarioControladorVO.NmUsuario = Constante.USUARIOSISTEMA
            _usuarioControladorVO.DsSenha = Constante.SENHAUSUARIOSISTEMA
            _usuarioControladorVO.NmControlador = "ServidorBriviLio38"
        End If
        Return _usuarioControladorVO
    End Function

    Private _BandeiraCartaoEDIBP As Controlador.BandeiraEDIBP
    ''' <summary>
    ''' Creates the Controlador.BandeiraEDIBP once, authenticated with UsuarioControladorVO rather
    ''' than the caller's usuarioVO, and reuses it on later calls.
    ''' </summary>
    Public Function bd() As Controlador.BandeiraEDIBP
        If _BandeiraCartaoEDIBP Is Nothing Then
            _BandeiraCartaoEDIBP = New Controlador.BandeiraEDIBP(UsuarioControladorVO)
        End If
        Return _BandeiraCartaoEDIBP
    End Function

    ''' <summary>
    ''' Resolves the user through Contexto._obterUsuario with the current credentials and BDados,
    ''' then grants any of the five known operation names. For example, "Excluir" returns True,
    ''' while an unlisted name such as "Listar" throws ErroGenericoException with that name in the
    ''' message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False
        'Retorna um usuario com as permissões do banco de acordo com o módulo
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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

    Public Sub ObterBandeiraCartaoEDI()
        Dim Itens As New List(Of Controlador.BandeiraEDIBO)
        Try

            ' The local connection is opened before the remote query, so the saves below share it
            ' until Finally closes it.
            BDados.AbrirConexao()

            ' Fetches brands from the controller service with arguments 0 and an empty string.
            ' Each result is written locally as a new BandeiraCartaoEDIBO keyed by IdBandeira and
            ' named by NmBandeira. No permission check or TransactionScope is used here, so each
            ' _salvar runs on its own.
            Itens = bd.Consultar(0, "")
            For Each item In Itens
                Dim BandeiraCartaoEDI As New BandeiraCartaoEDIBO(BDados)
                With BandeiraCartaoEDI
                    .CdBandeiraCartaoEDI = item.IdBandeira
                    .NmBandeiraCartaoEDI = item.NmBandeira
                    ._salvar()
                End With

            Next

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
End Class
