''' <summary>
''' Business-layer access to ProdutoANP records. Each public method opens the connection held in
''' BDados, checks the requested action through _acessoPermitido, then hands off to a data-access
''' object from FabricaDeDados or to the ProdutoANPBO's own persistence methods, and closes the
''' connection in Finally. Reads turn DbDataReader rows into ProdutoANPBO objects, replacing DBNull
''' columns with 0, False or String.Empty. Both Salvar and both Excluir overloads run inside a new
''' TransactionScope, while Incluir and Alterar create none. The Friend _consultar and _obter
''' variants never open or close the connection, so they suit callers that already hold BDados open,
''' such as objects built with the Friend constructor.
''' </summary>
Public Class ProdutoANPBP
    ''' <summary>
    ''' Connection wrapper shared by every method and handed to each ProdutoANPBO this class creates
    ''' or persists; it is set only by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoProdutoANP(ByVal DsAndamento As String)
    Public Sub New()
        ' Always throws, so callers must use a constructor that supplies the module or an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoANPBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados built with an empty second argument; a
        ' module value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.GestaoPatrimonio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoPatrimonio, "")
            Case Comum.Enumerador.ModuloSistema.GestaoComercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoComercial, "")
            Case Comum.Enumerador.ModuloSistema.GestaoFinanceira
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoFinanceira, "")
            Case Comum.Enumerador.ModuloSistema.GestaoRural
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoRural, "")
            Case Comum.Enumerador.ModuloSistema.Folha
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Folha, "")
            Case Comum.Enumerador.ModuloSistema.ControleFrota
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleFrota, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.APIServer
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.APIServer, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.DFE_Server
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFE_Server, "")

        End Select


        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses the caller's BancoDeDados, so this object shares its connection; this pairs with the
    ''' Friend _consultar and _obter methods, which leave opening and closing to the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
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
    ''' <summary>
    ''' Both filters go unchanged to the data layer, which receives 0 and an empty string when the
    ''' caller gives none; returns an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdProdutoANP As Integer = 0, _
                                                Optional ByVal NmProdutoANP As String = "") As List(Of ProdutoANPBO)

        Dim oProdutoANPDAL As IProdutoANPDAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oProdutoANP As ProdutoANPBO = Nothing
        Dim oListaProdutoANP As List(Of ProdutoANPBO) = New List(Of ProdutoANPBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to the user lookup.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is usable only while the connection is open, so every row is copied into
            ' a BO before Finally runs.
            oReader = oProdutoANPDAL._consultar(BDados, CdProdutoANP, NmProdutoANP)
            While oReader.Read

                ' Each BO is bound to this BDados so it can later persist itself through the same
                ' connection wrapper.
                oProdutoANP = New ProdutoANPBO(BDados)
                With oProdutoANP
                    ' Each column falls back to a default when DBNull: for example a row with
                    ' Cd_ProdutoANP 7 and Nm_ProdutoANP NULL yields CdProdutoANP 7 and
                    ' NmProdutoANP String.Empty.
                    If oReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CType(oReader.Item("Cd_ProdutoANP"), Integer)
                    Else
                        .CdProdutoANP = 0
                    End If

                    If oReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(oReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If oReader.Item("Nm_ProdutoANP") IsNot DBNull.Value Then
                        .NmProdutoANP = CType(oReader.Item("Nm_ProdutoANP"), String)
                    Else
                        .NmProdutoANP = String.Empty
                    End If

                    If oReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(oReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                oListaProdutoANP.Add(oProdutoANP)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and failure alike, so the connection is released even when the
            ' permission check or a cast throws.
            BDados.FecharConexao()
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        Return oListaProdutoANP

    End Function
    ''' <summary>
    ''' Zero is rejected before any database access; otherwise the result is the first row's BO, or
    ''' Nothing when the code matches no row.
    ''' </summary>
    Public Function Obter(ByRef CdProdutoANP As Integer) As ProdutoANPBO
        If CdProdutoANP = 0 Then
            Throw New Exception("Erro na consulta da ProdutoANP, não foi informado o código para pesquisa")
        End If
        Dim oProdutoANPDAL As IProdutoANPDAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oProdutoANP As ProdutoANPBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oReader = oProdutoANPDAL._obter(BDados, CdProdutoANP)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If oReader.Read Then
                oProdutoANP = New ProdutoANPBO(BDados)
                With oProdutoANP
                    If oReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CType(oReader.Item("Cd_ProdutoANP"), Integer)
                    Else
                        .CdProdutoANP = 0
                    End If

                    If oReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(oReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If oReader.Item("Nm_ProdutoANP") IsNot DBNull.Value Then
                        .NmProdutoANP = CType(oReader.Item("Nm_ProdutoANP"), String)
                    Else
                        .NmProdutoANP = String.Empty
                    End If

                    If oReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(oReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        ' Nothing when the code matched no row, so callers must check before using the result.
        Return oProdutoANP

    End Function
    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao: the caller must have
    ''' BDados open and must close it, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdProdutoANP As Integer = 0, _
                                                Optional ByVal NmProdutoANP As String = "") As List(Of ProdutoANPBO)

        Dim oProdutoANPDAL As IProdutoANPDAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oProdutoANP As ProdutoANPBO = Nothing
        Dim oListaProdutoANP As List(Of ProdutoANPBO) = New List(Of ProdutoANPBO)
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oReader = oProdutoANPDAL._consultar(BDados, CdProdutoANP, NmProdutoANP)
            While oReader.Read

                oProdutoANP = New ProdutoANPBO(BDados)
                With oProdutoANP
                    If oReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CType(oReader.Item("Cd_ProdutoANP"), Integer)
                    Else
                        .CdProdutoANP = 0
                    End If

                    If oReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(oReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If oReader.Item("Nm_ProdutoANP") IsNot DBNull.Value Then
                        .NmProdutoANP = CType(oReader.Item("Nm_ProdutoANP"), String)
                    Else
                        .NmProdutoANP = String.Empty
                    End If

                    If oReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(oReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                oListaProdutoANP.Add(oProdutoANP)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        Return oListaProdutoANP

    End Function
    ''' <summary>
    ''' Counterpart of Obter that leaves the connection to the caller, with the same zero-code
    ''' rejection and the same Nothing result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdProdutoANP As Integer) As ProdutoANPBO
        If CdProdutoANP = 0 Then
            Throw New Exception("Erro na consulta da ProdutoANP, não foi informado o código para pesquisa")
        End If
        Dim oProdutoANPDAL As IProdutoANPDAL = FabricaDeDados.FabricarProdutoANPDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oProdutoANP As ProdutoANPBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oReader = oProdutoANPDAL._obter(BDados, CdProdutoANP)
            If oReader.Read Then
                oProdutoANP = New ProdutoANPBO(BDados)
                With oProdutoANP
                    If oReader.Item("Cd_ProdutoANP") IsNot DBNull.Value Then
                        .CdProdutoANP = CType(oReader.Item("Cd_ProdutoANP"), Integer)
                    Else
                        .CdProdutoANP = 0
                    End If

                    If oReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(oReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If oReader.Item("Nm_ProdutoANP") IsNot DBNull.Value Then
                        .NmProdutoANP = CType(oReader.Item("Nm_ProdutoANP"), String)
                    Else
                        .NmProdutoANP = String.Empty
                    End If

                    If oReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(oReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If oReader IsNot Nothing Then
                oReader.Close()
            End If
        End Try

        Return oProdutoANP

    End Function
    ''' <summary>
    ''' Saves the list as one unit: only items whose FoiAtualizado is True are written, and an empty
    ''' list, or one with no changed items, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoANPBO As List(Of ProdutoANPBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed first, so the one opened
            ' inside the scope is a fresh open made while the new transaction is current.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one; if an item throws,
            ' Complete is skipped and disposing the scope rolls back the work done for earlier
            ' items.
            Using oTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oProdutoANP In ProdutoANPBO
                    If oProdutoANP.FoiAtualizado Then
                        ' Rebinding each item to this BDados sends every write through the
                        ' connection opened inside the scope, even for items created by another
                        ' ProdutoANPBP.
                        oProdutoANP.DefinirBDados(BDados)
                        oProdutoANP._salvar()
                    End If
                Next
                ' Complete only marks the transaction for commit when the scope is disposed at End
                ' Using; reaching it only after the loop makes the batch all-or-nothing.
                oTransacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' On the success path this runs after End Using has disposed the scope, closing the
            ' connection opened inside it.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of Salvar; unlike the list form it calls _salvar whatever FoiAtualizado
    ''' holds.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoANPBO As ProdutoANPBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using oTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoANPBO.DefinirBDados(BDados)
                ProdutoANPBO._salvar()
                oTransacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Returns an unsaved ProdutoANPBO bound to BDados; Finally closes the connection before the
    ''' caller gets the object, so it is open only for the permission check.
    ''' </summary>
    Public Function Novo() As ProdutoANPBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoANPBO(BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever _incluir returns; unlike Salvar and Excluir, no TransactionScope is created
    ''' here.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoANP As ProdutoANPBO) As Integer
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ProdutoANP.DefinirBDados(BDados)
            Return ProdutoANP._incluir()

        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Same sequence as Incluir, checked against "Alterar" and calling _alterar, with no
    ''' transaction scope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoANP As ProdutoANPBO)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProdutoANP.DefinirBDados(BDados)
            ProdutoANP._alterar()

        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one new transaction, with no FoiAtualizado filter; a
    ''' failure on any item leaves Complete uncalled, so the deletions already made in the loop are
    ''' rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoANPBO As List(Of ProdutoANPBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using oTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oProdutoANP In ProdutoANPBO
                    oProdutoANP.DefinirBDados(BDados)
                    oProdutoANP._excluir()
                Next
                oTransacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete following the same close, reopen-in-scope, Complete sequence as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoANPBO As ProdutoANPBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using oTransacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoANPBO.DefinirBDados(BDados)
                ProdutoANPBO._excluir()
                oTransacao.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an action name to a permission: each of the five recognized names yields True, and any
    ''' other name throws instead of returning False, so "Excluir" returns True while "Listar"
    ''' raises an error naming Listar.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim oRetorno As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                oRetorno = True
                Exit Select
            Case "Incluir"
                oRetorno = True
                Exit Select
            Case "Alterar"
                oRetorno = True
                Exit Select
            Case "Excluir"
                oRetorno = True
                Exit Select
            Case "Impremir"
                oRetorno = True
                Exit Select
            Case Else
                ' The message appends the method name to the support hint, e.g. "Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo + " procure o suporte técnico")))
        End Select
        Return oRetorno
    End Function
End Class
