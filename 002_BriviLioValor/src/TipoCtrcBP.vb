' Coordinates reading and writing of TipoCtrc records for a given system module. Each instance
' holds one BancoDeDados and one UsuarioVO; every operation first runs _acessoPermitido, then
' either reads rows through the ITipoCtrcDAL from FabricaDeDados into TipoCtrcBO objects or hands
' a TipoCtrcBO this instance's BancoDeDados via DefinirBDados and calls its own save, insert,
' update or delete method. Public methods open the connection and close it in Finally, while the
' Friend _consultar and _obter never open or close it, so their caller must already have it open.
' Batch Salvar and both Excluir overloads run their writes inside a new TransactionScope.
Option Strict On
Option Explicit On
Imports BriviLio.Valor.Comum

''' <summary>
''' Every TipoCtrcBO that this class builds or saves is bound to the same BancoDeDados, so the
''' connection state set by one method is what the BO sees.
''' </summary>
Public Class TipoCtrcBP
    ''' <summary>
    ''' Set only by the constructors. With the module constructor it stays Nothing when the module
    ''' matches none of the listed cases.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Construtor"
    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that supplies a module or an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCtrcBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>Construtor do BP.</summary>
    ''' <param name="NoModuloSistema">Módulo do sistema.</param>
    ''' <param name="UsuarioVO">Informações do usuário logado.</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados built with that module and an empty string.
        ' There is no Case Else, so any other ModuloSistema value leaves _BDados as Nothing, and
        ' every method that later calls AbrirConexao or passes _BDados on would then fail.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Frota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frota, "")
            Case Enumerador.ModuloSistema.Mob
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Mob, "")
            Case Enumerador.ModuloSistema.Oficina
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Oficina, "")
            Case Enumerador.ModuloSistema.Gestao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Gestao, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.ControleFrota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleFrota, "")
            Case Enumerador.ModuloSistema.Contas_Filiais
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contas_Filiais, "")
            Case Enumerador.ModuloSistema.Controle_Entregas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Controle_Entregas, "")
            Case Enumerador.ModuloSistema.Obra
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Obra, "")
            Case Enumerador.ModuloSistema.Manifesto_CTE_MDFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Manifesto_CTE_MDFE, "")
        End Select
        ' Kept so that _acessoPermitido can pass it to Contexto._obterUsuario on every check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns instead of creating one. This is the setup the
    ''' Friend _consultar and _obter need, since they rely on a connection someone else opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Eventos referentes a classe"
    ''' <summary>Evento de andamento da tarefa.</summary>
    ''' <param name="DsAndamento">Descrisão do andamento da tarefa.</param>
    Public Event AndamentoTipoCtrc(ByVal DsAndamento As String)
#End Region

#Region "Métodos públicos do BP"

#Region "Consultas"


    ''' <summary>
    ''' Parameters left out arrive as Nothing, which for Integer is 0, so a call with no arguments
    ''' passes 0 and 0 to the DAL query. Unlike Obter, 0 for both is not rejected here.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoCtrc As Integer = Nothing) As List(Of TipoCtrcBO)
        Dim TipoCtrcDAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TipoCtrcBO As List(Of TipoCtrcBO) = New List(Of TipoCtrcBO)
        Try
            ' Opened before the permission check because the check looks up the user through this
            ' same BancoDeDados.
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = TipoCtrcDAL._consultar(_BDados, CdPessoaUsuaria, CdTipoCtrc)
            ' One TipoCtrcBO is added per row. An empty result gives an empty list, not Nothing.
            While dr.Read()
                Dim TipoCtrc As New TipoCtrcBO(_BDados)
                With TipoCtrc
                    ' A database NULL becomes the type default: 0 for the Integer codes, False for
                    ' IcSincronizado and String.Empty for the texts. A NULL Cd_SubSerie and a
                    ' stored 0 therefore both end up as CdSubSerie = 0.
                    If Not dr("Cd_Modelo") Is DBNull.Value Then TipoCtrc.CdModelo = CType(dr("Cd_Modelo"), Integer) Else TipoCtrc.CdModelo = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then TipoCtrc.CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else TipoCtrc.CdPessoaUsuaria = Nothing
                    If Not dr("Cd_SubSerie") Is DBNull.Value Then TipoCtrc.CdSubSerie = CType(dr("Cd_SubSerie"), Integer) Else TipoCtrc.CdSubSerie = Nothing
                    If Not dr("Cd_TipoCtrc") Is DBNull.Value Then TipoCtrc.CdTipoCtrc = CType(dr("Cd_TipoCtrc"), Integer) Else TipoCtrc.CdTipoCtrc = Nothing
                    If Not dr("Ds_Serie") Is DBNull.Value Then TipoCtrc.DsSerie = CType(dr("Ds_Serie"), String) Else TipoCtrc.DsSerie = String.Empty
                    If Not dr("Ds_TipoCtrc") Is DBNull.Value Then TipoCtrc.DsTipoCtrc = CType(dr("Ds_TipoCtrc"), String) Else TipoCtrc.DsTipoCtrc = String.Empty
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then TipoCtrc.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else TipoCtrc.IcSincronizado = Nothing
                    If Not dr("No_CheckSum") Is DBNull.Value Then TipoCtrc.NoCheckSum = CType(dr("No_CheckSum"), Integer) Else TipoCtrc.NoCheckSum = Nothing
                End With
                TipoCtrcBO.Add(TipoCtrc)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is never left open by this method.
            _BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return TipoCtrcBO
    End Function
    ''' <summary>
    ''' Returns a single record, or Nothing when the query yields no row. Only the first row is
    ''' read, even if the DAL returns more.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As TipoCtrcBO
        ' Integer Nothing is 0, so the call is rejected only when both codes are 0. For example,
        ' Obter(0, 5) proceeds and Obter(0, 0) throws.
        If CdPessoaUsuaria = Nothing And CdTipoCtrc = Nothing Then Throw New Exception("Erro na consulta da TipoCtrc, não foi informado o código para pesquisa")

        Dim TipoCtrcDAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
        Dim dr As Common.DbDataReader
        Dim TipoCtrcBO As TipoCtrcBO = Nothing
        Try
            _BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = TipoCtrcDAL._obter(_BDados, CdPessoaUsuaria, CdTipoCtrc)
            ' Column mapping and NULL defaults are the same as in Consultar.
            If dr.Read() Then
                Dim TipoCtrc As New TipoCtrcBO(_BDados)
                With TipoCtrc
                    If Not dr("Cd_Modelo") Is DBNull.Value Then .CdModelo = CType(dr("Cd_Modelo"), Integer) Else .CdModelo = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_SubSerie") Is DBNull.Value Then .CdSubSerie = CType(dr("Cd_SubSerie"), Integer) Else .CdSubSerie = Nothing
                    If Not dr("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = CType(dr("Cd_TipoCtrc"), Integer) Else .CdTipoCtrc = Nothing
                    If Not dr("Ds_Serie") Is DBNull.Value Then .DsSerie = CType(dr("Ds_Serie"), String) Else .DsSerie = String.Empty
                    If Not dr("Ds_TipoCtrc") Is DBNull.Value Then .DsTipoCtrc = CType(dr("Ds_TipoCtrc"), String) Else .DsTipoCtrc = String.Empty
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                TipoCtrcBO = TipoCtrc
            End If
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return TipoCtrcBO
    End Function

    ''' <summary>
    ''' Same mapping and result as Consultar, but it never opens or closes _BDados. It only closes
    ''' the reader, so it must run on an already open connection, such as one shared through the
    ''' Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal CdTipoCtrc As Integer = Nothing) As List(Of TipoCtrcBO)
        Dim TipoCtrcDAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim TipoCtrcBO As List(Of TipoCtrcBO) = New List(Of TipoCtrcBO)
        Try
            ' The user lookup inside this check also uses _BDados, so the connection has to be
            ' open before this call.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = TipoCtrcDAL._consultar(_BDados, CdPessoaUsuaria, CdTipoCtrc)
            While dr.Read()
                Dim TipoCtrc As New TipoCtrcBO(_BDados)
                With TipoCtrc
                    If Not dr("Cd_Modelo") Is DBNull.Value Then .CdModelo = CType(dr("Cd_Modelo"), Integer) Else .CdModelo = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_SubSerie") Is DBNull.Value Then .CdSubSerie = CType(dr("Cd_SubSerie"), Integer) Else .CdSubSerie = Nothing
                    If Not dr("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = CType(dr("Cd_TipoCtrc"), Integer) Else .CdTipoCtrc = Nothing
                    If Not dr("Ds_Serie") Is DBNull.Value Then .DsSerie = CType(dr("Ds_Serie"), String) Else .DsSerie = String.Empty
                    If Not dr("Ds_TipoCtrc") Is DBNull.Value Then .DsTipoCtrc = CType(dr("Ds_TipoCtrc"), String) Else .DsTipoCtrc = String.Empty
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                TipoCtrcBO.Add(TipoCtrc)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return TipoCtrcBO
    End Function

    ''' <summary>
    ''' Same rules as Obter, including the both-zero rejection and the Nothing result when no row is
    ''' found, but it leaves connection handling to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoCtrc As Integer) As TipoCtrcBO
        If CdPessoaUsuaria = Nothing And CdTipoCtrc = Nothing Then Throw New Exception("Erro na consulta da TipoCtrc, não foi informado o código para pesquisa")

        Dim TipoCtrcDAL As ITipoCtrcDAL = FabricaDeDados.FabricarTipoCtrcDAL()
        Dim dr As Common.DbDataReader
        Dim TipoCtrcBO As TipoCtrcBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = TipoCtrcDAL._obter(_BDados, CdPessoaUsuaria, CdTipoCtrc)
            If dr.Read() Then
                Dim TipoCtrc As New TipoCtrcBO(_BDados)
                With TipoCtrc
                    If Not dr("Cd_Modelo") Is DBNull.Value Then .CdModelo = CType(dr("Cd_Modelo"), Integer) Else .CdModelo = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Cd_SubSerie") Is DBNull.Value Then .CdSubSerie = CType(dr("Cd_SubSerie"), Integer) Else .CdSubSerie = Nothing
                    If Not dr("Cd_TipoCtrc") Is DBNull.Value Then .CdTipoCtrc = CType(dr("Cd_TipoCtrc"), Integer) Else .CdTipoCtrc = Nothing
                    If Not dr("Ds_Serie") Is DBNull.Value Then .DsSerie = CType(dr("Ds_Serie"), String) Else .DsSerie = String.Empty
                    If Not dr("Ds_TipoCtrc") Is DBNull.Value Then .DsTipoCtrc = CType(dr("Ds_TipoCtrc"), String) Else .DsTipoCtrc = String.Empty
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With
                TipoCtrcBO = TipoCtrc
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection stays as the caller left it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return TipoCtrcBO
    End Function

#End Region

#Region "Persistencia"
    ''' <summary>
    ''' Salva as alterações de uma coleção de TipoCtrcBO.
    ''' </summary>
    ''' <param name="TipoCtrcBO">Coleção que será salva.</param>
    Public Sub Salvar(ByRef TipoCtrcBO As List(Of TipoCtrcBO))
        ' Saves only the items flagged FoiAtualizado, all in one transaction.
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed before the TransactionScope
            ' is created, and reopened inside it, so all writes happen on a connection opened
            ' while the scope exists.
            _BDados.FecharConexao()
            ' RequiresNew gives this batch its own transaction, separate from any ambient
            ' transaction the caller may have.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each TipoCtrc In TipoCtrcBO
                    ' Unchanged items are skipped entirely, so they are neither bound to _BDados
                    ' nor saved.
                    If TipoCtrc.FoiAtualizado Then
                        ' Rebinds each item to this BP's BancoDeDados before saving, whichever
                        ' instance it was loaded with.
                        TipoCtrc.DefinirBDados(_BDados)
                        TipoCtrc._salvar()
                    End If
                Next
                ' Reached only when every _salvar succeeds. If any one throws, the scope is
                ' disposed without Complete and none of the batch's changes are committed. An
                ' empty list completes with no writes.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, on both the success and the
            ' failure path.
            _BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva as alterações de uma TipoCtrcBO.
    ''' </summary>
    ''' <param name="TipoCtrcBO">TipoCtrcBO que será salva.</param>
    Public Sub Salvar(ByRef TipoCtrcBO As TipoCtrcBO)
        ' Single-item version of Salvar. It saves the object whether or not FoiAtualizado is set,
        ' inside its own RequiresNew transaction.
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            _BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                TipoCtrcBO.DefinirBDados(_BDados)
                TipoCtrcBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty TipoCtrcBO bound to _BDados after an "Alterar" permission check. The
    ''' connection is closed again before the caller gets the object, so the object must later go
    ''' through Salvar, Incluir or Alterar, which rebind and reopen it.
    ''' </summary>
    Public Function Novo() As TipoCtrcBO
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New TipoCtrcBO(_BDados)
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir produces for the new record. Unlike Salvar and Excluir, it
    ''' opens no TransactionScope and uses only the open connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoCtrc As TipoCtrcBO) As Integer
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            TipoCtrc.DefinirBDados(_BDados)
            Return TipoCtrc._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates through _alterar on the open connection, with no TransactionScope, and checks the
    ''' "Alterar" permission first.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCtrc As TipoCtrcBO)
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TipoCtrc.DefinirBDados(_BDados)
            TipoCtrc._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>Exclui uma coleção de TipoCtrcBO do banco de dados.</summary>
    ''' <param name="TipoCtrcBO">Coleção de TipoCtrcBO que será excluída.</param>
    ''' <param name="IcSincronizando">Flag indicativa da execução via Sincronização.</param>
    Public Sub Excluir(ByRef TipoCtrcBO As List(Of TipoCtrcBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list, whether or not it was changed, all inside one
        ' RequiresNew transaction. If any _excluir throws, none of the deletions is committed.
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            ' The same close-then-reopen order as Salvar, so the deletes run on a connection
            ' opened inside the new scope.
            _BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                For Each TipoCtrc In TipoCtrcBO
                    TipoCtrc.DefinirBDados(_BDados)
                    TipoCtrc._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>Exclui uma TipoCtrcBO do banco de dados.</summary>
    ''' <param name="TipoCtrcBO">TipoCtrcBO que será excluída.</param>
    ''' <param name="IcSincronizando">Flag indicativa da execução via Sincronização.</param>
    Public Sub Excluir(ByRef TipoCtrcBO As TipoCtrcBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete with the same permission check, transaction and connection order as
        ' the list overload.
        Try
            _BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            _BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                _BDados.AbrirConexao()
                TipoCtrcBO.DefinirBDados(_BDados)
                TipoCtrcBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            _BDados.FecharConexao()
        End Try
    End Sub
#End Region

#End Region

#Region "Métodos privados do BP"

    ''' <summary>
    ''' Returns True for each of the five recognised operation names. Any other name throws
    ''' ErroGenericoException from inside the Select, so callers never get False for an unknown
    ''' name. For example, "Imprimir" spelled that way falls into Case Else and throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Runs first on every check, for every operation name, and queries through BDados, which
        ' is why the public methods open the connection before calling this method.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            ' Matches only this exact spelling.
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The message ends with dsMetodo followed by " procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

#End Region

End Class
