''' <summary>
''' Coordinates reading and writing TEFHouse records for a given system module and user. Each public
''' method opens the BancoDeDados connection and runs _acessoPermitido for its operation. It then
''' delegates either to an ITEFHouseDAL built by FabricaDeDados or to TEFHouseBO's own _Salvar,
''' _Incluir, _Alterar or _Excluir, after handing the object the same BDados, and closes the
''' connection in Finally. Batch saves and deletes run inside a new TransactionScope, so a failure
''' on one record undoes the whole batch. The Friend _consultar and _obter variants neither open nor
''' close the connection, so they expect a caller that already holds it open.
''' </summary>
Public Class TEFHouseBP
    Private _BDados As BancoDeDados
    Public Sub New()
        ' Refuses construction without a module, forcing callers onto an overload that supplies a
        ' module or an existing BancoDeDados, so BDados is set up before any method runs.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TEFHouseBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the same module that was passed in. A module value not listed in
    ''' the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub new (ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrador)
            Case Comum.Enumerador.ModuloSistema.Varejo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Varejo)
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV)
            Case Comum.Enumerador.ModuloSistema.MobileAutoAtendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MobileAutoAtendimento)
            Case Comum.Enumerador.ModuloSistema.PDVMobile
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDVMobile)
            Case Comum.Enumerador.ModuloSistema.Restaurante
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Restaurante)
            Case Comum.Enumerador.ModuloSistema.MobileBalconista
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MobileBalconista)
            Case Comum.Enumerador.ModuloSistema.PDVGrafico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDVGrafico)
            Case Comum.Enumerador.ModuloSistema.Concessaria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Concessaria)
            Case Comum.Enumerador.ModuloSistema.ValorBridge
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorBridge)
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares an already built BancoDeDados, so assembly-internal callers can reuse their
    ''' connection, for example together with the Friend _consultar and _obter.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTEFHouse(DsAndamento As String)
    ''' <summary>
    ''' Both filters are passed straight to the DAL's _Consultar. Each returned row becomes one
    ''' TEFHouseBO, and an empty result yields an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional NmTefHouse As String = "", Optional CdTefHouse As Integer = 0) As List(Of TEFHouseBO)
        Dim oTEFHouseDAL As ITEFHouseDAL
        Dim oDr As Common.DbDataReader = Nothing
        Dim oTEFHouseBOLst As New List(Of TEFHouseBO)

        oTEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oTEFHouseDAL._Consultar(BDados, NmTefHouse, CdTefHouse)
            While oDr.Read
                With New TEFHouseBO(BDados)
                    ' NULL columns get defaults instead of DBNull. For example, a row with
                    ' Nm_TefHouse NULL, Cd_TefHouse 5 and No_CheckSum NULL becomes a TEFHouseBO
                    ' with NmTefHouse empty, CdTefHouse 5 and NoCheckSum 0.
                    If oDr("Nm_TefHouse") IsNot DBNull.Value Then
                        .NmTefHouse = oDr("Nm_TefHouse")
                    Else
                        .NmTefHouse = String.Empty
                    End If
                    If oDr("Cd_TefHouse") IsNot DBNull.Value Then
                        .CdTefHouse = oDr("Cd_TefHouse")
                    Else
                        .CdTefHouse = 0
                    End If
                    If oDr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oDr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                    oTEFHouseBOLst.Add(.Self)
                End With
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection opened above is released even when
            ' the permission check or the read throws.
            BDados.FecharConexao()
            If oDr IsNot Nothing Then oDr.Close()
        End Try

        Return oTEFHouseBOLst
    End Function
    ''' <summary>
    ''' Returns a single record by code. It reads only the first row from the DAL and returns
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdTefHouse As Integer) As TEFHouseBO
        Dim oTEFHouseDAL As ITEFHouseDAL
        Dim oDr As Common.DbDataReader = Nothing
        Dim oTEFHouseBO As TEFHouseBO = Nothing

        ' A code of 0 is rejected before any connection is opened, so nothing needs closing on
        ' this path.
        If CdTefHouse = 0 Then
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        oTEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oTEFHouseDAL._Obter(BDados, CdTefHouse)
            If oDr.Read() Then
                With New TEFHouseBO(BDados)
                    If oDr("Nm_TefHouse") IsNot DBNull.Value Then
                        .NmTefHouse = oDr("Nm_TefHouse")
                    Else
                        .NmTefHouse = String.Empty
                    End If
                    If oDr("Cd_TefHouse") IsNot DBNull.Value Then
                        .CdTefHouse = oDr("Cd_TefHouse")
                    Else
                        .CdTefHouse = 0
                    End If
                    If oDr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oDr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                    oTEFHouseBO = .Self
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oDr IsNot Nothing Then oDr.Close()
        End Try

        Return oTEFHouseBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it does not open or close BDados. The caller must already
    ''' have the connection open, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional NmTefHouse As String = "", Optional CdTefHouse As Integer = 0) As List(Of TEFHouseBO)
        Dim oTEFHouseDAL As ITEFHouseDAL
        Dim oDr As Common.DbDataReader = Nothing
        Dim oTEFHouseBOLst As New List(Of TEFHouseBO)

        oTEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oTEFHouseDAL._Consultar(BDados, NmTefHouse, CdTefHouse)
            While oDr.Read
                With New TEFHouseBO(BDados)
                    If oDr("Nm_TefHouse") IsNot DBNull.Value Then
                        .NmTefHouse = oDr("Nm_TefHouse")
                    Else
                        .NmTefHouse = String.Empty
                    End If
                    If oDr("Cd_TefHouse") IsNot DBNull.Value Then
                        .CdTefHouse = oDr("Cd_TefHouse")
                    Else
                        .CdTefHouse = 0
                    End If
                    If oDr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oDr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                    oTEFHouseBOLst.Add(.Self)
                End With
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If oDr IsNot Nothing Then oDr.Close()
        End Try

        Return oTEFHouseBOLst
    End Function
    ''' <summary>
    ''' Same as Obter without connection handling. It still rejects code 0 and returns Nothing when
    ''' no row matches, and it relies on the caller's open connection.
    ''' </summary>
    Friend Function _obter(ByRef CdTefHouse As Integer) As TEFHouseBO
        Dim oTEFHouseDAL As ITEFHouseDAL
        Dim oDr As Common.DbDataReader = Nothing
        Dim oTEFHouseBO As TEFHouseBO = Nothing

        If CdTefHouse = 0 Then
            Throw New Exception("Erro na consulta da TEFHouse, não foi informado o código para pesquisa")
        End If

        oTEFHouseDAL = FabricaDeDados.FabricarTEFHouseDAL()
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            oDr = oTEFHouseDAL._Obter(BDados, CdTefHouse)
            If oDr.Read() Then
                With New TEFHouseBO(BDados)
                    If oDr("Nm_TefHouse") IsNot DBNull.Value Then
                        .NmTefHouse = oDr("Nm_TefHouse")
                    Else
                        .NmTefHouse = String.Empty
                    End If
                    If oDr("Cd_TefHouse") IsNot DBNull.Value Then
                        .CdTefHouse = oDr("Cd_TefHouse")
                    Else
                        .CdTefHouse = 0
                    End If
                    If oDr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = oDr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                    oTEFHouseBO = .Self
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If oDr IsNot Nothing Then oDr.Close()
        End Try

        Return oTEFHouseBO
    End Function

    ''' <summary>
    ''' Saves a batch atomically. Only items whose FoiAtualizado is True are written, and all of
    ''' them share this instance's BDados.
    ''' </summary>
    Public Sub Salvar(ByRef TEFHouseBO As List(Of TEFHouseBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check uses its own short-lived connection, which is closed here so
            ' the next one can be opened inside the transaction scope.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh ambient transaction even if the caller already has one.
            ' The connection is opened inside the scope so that it can enlist in it.
            Using Esc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oTEFHouseBO As TEFHouseBO In TEFHouseBO
                    ' Unchanged items are skipped, so a list with no updated items commits an
                    ' empty transaction.
                    If oTEFHouseBO.FoiAtualizado Then
                        oTEFHouseBO.DefinirBDados(BDados)
                        oTEFHouseBO._Salvar()
                    End If
                Next
                ' Complete is reached only after every item has saved. If any _Salvar throws,
                ' disposing the scope without Complete rolls back the items already written.
                Esc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection left open by the scope, or by the permission check if it
            ' threw.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object version of the batch Salvar. It writes the object whether or not FoiAtualizado
    ''' is set.
    ''' </summary>
    Public Sub Salvar(ByRef TEFHouseBO As TEFHouseBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Esc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TEFHouseBO.DefinirBDados(BDados)
                TEFHouseBO._Salvar()

                Esc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty TEFHouseBO bound to this BDados. The connection is closed again in Finally,
    ''' so the caller gets the object while the connection is closed.
    ''' </summary>
    Public Function Novo() As TEFHouseBO
        Try
            BDados.AbrirConexao()
            ' Creating a blank object is gated by the "Alterar" permission.
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TEFHouseBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns the Integer produced by the
    ''' object's _Incluir.
    ''' </summary>
    Public Function Incluir(ByRef TEFHouse As TEFHouseBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TEFHouse.DefinirBDados(BDados)
            Return TEFHouse._Incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record on the shared connection, with no TransactionScope around it.
    ''' </summary>
    Public Sub Alterar(ByRef TEFHouse As TEFHouseBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TEFHouse.DefinirBDados(BDados)
            TEFHouse._Alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, with no FoiAtualizado filter.
    ''' Either all deletions commit or none do.
    ''' </summary>
    Public Sub Excluir(ByRef TEFHouseBO As List(Of TEFHouseBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Esc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each oTEFHouseBO As TEFHouseBO In TEFHouseBO
                    oTEFHouseBO.DefinirBDados(BDados)
                    oTEFHouseBO._Excluir()
                Next
                Esc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object delete, wrapped in its own new transaction like the batch version.
    ''' </summary>
    Public Sub Excluir(ByRef TEFHouseBO As TEFHouseBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using Esc As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TEFHouseBO.DefinirBDados(BDados)
                TEFHouseBO._Excluir()

                Esc.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Private _usuarioControladorVO As Comum.UsuarioVO
    ''' <summary>
    ''' Lazily builds one UsuarioVO from the system user name and password constants and caches it.
    ''' Later calls return the same instance.
    ''' </summary>
    Public Function UsuarioControladorVO() As Comum.UsuarioVO
        If _usuarioControladorVO Is Nothing Then
            _usuarioControladorVO = New Comum.UsuarioVO
            _usuarioControladorVO.NmUsuario = Comum.Constante.USUARIOSISTEMA
            _usuarioControladorVO.DsSenha = Comum.Constante.SENHAUSUARIOSISTEMA
        End If
        Return _usuarioControladorVO
    End Function
    Private _TEFHouseBP As Controlador.TEFHouseBP
    ''' <summary>
    ''' Lazily creates one Controlador.TEFHouseBP authenticated with UsuarioControladorVO, cached
    ''' for the life of this object.
    ''' </summary>
    Public Function bf() As Controlador.TEFHouseBP
        If _TEFHouseBP Is Nothing Then
            _TEFHouseBP = New Controlador.TEFHouseBP(UsuarioControladorVO)
        End If
        Return _TEFHouseBP
    End Function

    ''' <summary>
    ''' Returns True for the five known operation names: Consultar, Incluir, Alterar, Excluir and
    ''' Imprimir. Any other name throws ErroGenericoException, so a misspelled name passed by a
    ''' caller surfaces as a permission error.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim PermissaoAcesso As Boolean = False
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                PermissaoAcesso = True
            Case "Incluir"
                PermissaoAcesso = True
            Case "Alterar"
                PermissaoAcesso = True
            Case "Excluir"
                PermissaoAcesso = True
            Case "Imprimir"
                PermissaoAcesso = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return PermissaoAcesso
    End Function


    ''' <summary>
    ''' Copies each record returned by bf.Consultar into a new local TEFHouseBO and saves it through
    ''' the connection opened here. IdTefHouse maps to CdTefHouse and DsTefHouse maps to NmTefHouse,
    ''' and NoCheckSum is left unset.
    ''' </summary>
    Public Sub ObterTEFHouse()
        Dim oTEFHouseBOLst As New List(Of Controlador.TEFHouseBO)
        Try
            BDados.AbrirConexao()

            ' Consultar is called with no arguments, so whatever the controller returns for its
            ' defaults is copied.
            oTEFHouseBOLst = bf.Consultar
            For Each oTEFHouse As Controlador.TEFHouseBO In oTEFHouseBOLst
                With New TEFHouseBO(BDados)
                    .CdTefHouse = oTEFHouse.IdTefHouse
                    .NmTefHouse = oTEFHouse.DsTefHouse
                    ' Each record is saved separately with no enclosing TransactionScope, so
                    ' records copied before a failure stay saved.
                    ._salvar
                end with
            Next
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
End Class
