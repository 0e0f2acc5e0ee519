' Business layer for TituloEPatente records. It reads rows through an ITituloEPatenteDAL built by
' FabricaDeDados and maps each row into a TituloEPatenteBO, and it sends writes back through the
' BO's own _salvar, _incluir, _alterar and _excluir methods. Each public data method opens the
' shared BancoDeDados, runs _acessoPermitido, does its work and closes the connection in Finally.
' The Friend _consultar and _obter never open or close the connection, so the caller must manage
' it. Salvar and Excluir close the connection after the permission check and reopen it inside a
' RequiresNew TransactionScope, so all the writes in one call commit or roll back together.
Imports  BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

Public Class TituloEPatenteBP
    ''' <summary>
    ''' Connection holder shared by every method here and handed to each BO through its constructor
    ''' or DefinirBDados, so the BOs read and write on the same connection this object opens and
    ''' closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check; it is stored as given and
    ''' never changed here.
    ''' </summary>
    Private _usuarioVO As Valor.Comum.UsuarioVO
    Public Event AndamentoTituloEPatente(ByVal DsAndamento As String)
    ''' <summary>
    ''' This form always throws, so an instance can only be made through a constructor that supplies
    ''' a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TituloEPatenteBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Valor.Comum.UsuarioVO)
        MyBase.New()
        ' Each listed module gets its own BancoDeDados built for that module with an empty second
        ' argument; a ModuloSistema value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case ModuloSistema.ModCliente
                _BDados = New BancoDeDados(ModuloSistema.ModCliente, "")
            Case ModuloSistema.ModEstoque
                _BDados = New BancoDeDados(ModuloSistema.ModEstoque, "")
            Case ModuloSistema.ModFinanceiro
                _BDados = New BancoDeDados(ModuloSistema.ModFinanceiro, "")
            Case ModuloSistema.ModLogin
                _BDados = New BancoDeDados(ModuloSistema.ModLogin, "")
            Case ModuloSistema.ModPatio
                _BDados = New BancoDeDados(ModuloSistema.ModPatio, "")
            Case ModuloSistema.ModFiscal
                _BDados = New BancoDeDados(ModuloSistema.ModFiscal, "")
            Case ModuloSistema.ModContabilidade
                _BDados = New BancoDeDados(ModuloSistema.ModContabilidade, "")
            Case ModuloSistema.ModGestor
                _BDados = New BancoDeDados(ModuloSistema.ModGestor, "")
            Case ModuloSistema.ModRecepcao
                _BDados = New BancoDeDados(ModuloSistema.ModRecepcao, "")
            Case ModuloSistema.ModRelatorios
                _BDados = New BancoDeDados(ModuloSistema.ModRelatorios, "")
            Case ModuloSistema.ModEcommerce
                _BDados = New BancoDeDados(ModuloSistema.ModEcommerce, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one, so this object
    ''' shares that caller's connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Valor.Comum.UsuarioVO)
        MyBase.New()
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property


    ''' <summary>
    ''' Opens the connection, checks permission, then reads every row the data layer returns for
    ''' CdTituloEPatente; the value, including the default 0, is passed unchanged to
    ''' ITituloEPatenteDAL._consultar, which decides the filter. If no rows come back, the result is
    ''' an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTituloEPatente As Integer = 0) As List(Of TituloEPatenteBO)
        Dim TituloEPatenteDAL As ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim lstRetorno As New List(Of TituloEPatenteBO)
        Try
            BDados.AbrirConexao()

            ' The check runs after AbrirConexao because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = TituloEPatenteDAL._consultar(BDados, CdTituloEPatente)
            Do While rdr.Read()
                Dim objTituloEPatente As New TituloEPatenteBO(BDados)
                With objTituloEPatente

                    ' Each column is tested for DBNull before conversion, because CInt, CBool or
                    ' CStr on DBNull.Value would throw. A NULL maps to 0, False or String.Empty,
                    ' so a NULL Cd_TituloEPatente gives a BO whose CdTituloEPatente is 0.
                    If rdr.Item("Cd_TituloEPatente") Is DBNull.Value = False Then
                        .CdTituloEPatente = CInt(rdr.Item("Cd_TituloEPatente"))
                    Else
                        .CdTituloEPatente = 0
                    End If

                    If rdr.Item("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(rdr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If rdr.Item("Nm_AbreviacaoTituloEPatente") Is DBNull.Value = False Then
                        .NmAbreviacaoTituloEPatente = CStr(rdr.Item("Nm_AbreviacaoTituloEPatente"))
                    Else
                        .NmAbreviacaoTituloEPatente = String.Empty
                    End If

                    If rdr.Item("Nm_TituloEPatente") Is DBNull.Value = False Then
                        .NmTituloEPatente = CStr(rdr.Item("Nm_TituloEPatente"))
                    Else
                        .NmTituloEPatente = String.Empty
                    End If
                    If rdr.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(rdr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lstRetorno.Add(objTituloEPatente)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error alike, so the connection is closed even when the
            ' permission check or a conversion throws.
            BDados.FecharConexao()
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try
        Return lstRetorno
    End Function


    ''' <summary>
    ''' Returns the single record with this code, or Nothing when the reader has no row. The
    ''' argument is ByRef but is never changed here.
    ''' </summary>
    Public Function Obter(ByRef CdTituloEPatente As Integer) As TituloEPatenteBO
        ' A code of 0 is rejected before any connection is opened or any permission is checked.
        If CdTituloEPatente = 0 Then Throw New Exception("Erro na consulta da TituloEPatente, não foi informado o código para pesquisa")
        Dim TituloEPatenteDAL As ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim objRetorno As TituloEPatenteBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = TituloEPatenteDAL._obter(BDados, CdTituloEPatente)
            ' Only the first row is read; any further rows the data layer returns are ignored.
            If rdr.Read Then
                Dim objTituloEPatente As New TituloEPatenteBO(BDados)
                With objTituloEPatente

                    If rdr.Item("Cd_TituloEPatente") Is DBNull.Value = False Then
                        .CdTituloEPatente = CInt(rdr.Item("Cd_TituloEPatente"))
                    Else
                        .CdTituloEPatente = 0
                    End If

                    If rdr.Item("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(rdr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If rdr.Item("Nm_AbreviacaoTituloEPatente") Is DBNull.Value = False Then
                        .NmAbreviacaoTituloEPatente = CStr(rdr.Item("Nm_AbreviacaoTituloEPatente"))
                    Else
                        .NmAbreviacaoTituloEPatente = String.Empty
                    End If

                    If rdr.Item("Nm_TituloEPatente") Is DBNull.Value = False Then
                        .NmTituloEPatente = CStr(rdr.Item("Nm_TituloEPatente"))
                    Else
                        .NmTituloEPatente = String.Empty
                    End If
                    If rdr.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(rdr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                objRetorno = objTituloEPatente
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try
        Return objRetorno
    End Function


    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. It needs an open
    ''' connection and runs inside whatever connection or transaction the caller already started.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTituloEPatente As Integer = 0) As List(Of TituloEPatenteBO)
        Dim TituloEPatenteDAL As ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim lstRetorno As New List(Of TituloEPatenteBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = TituloEPatenteDAL._consultar(BDados, CdTituloEPatente)
            Do While rdr.Read()
                Dim objTituloEPatente As New TituloEPatenteBO(BDados)
                With objTituloEPatente

                    If rdr.Item("Cd_TituloEPatente") Is DBNull.Value = False Then
                        .CdTituloEPatente = CInt(rdr.Item("Cd_TituloEPatente"))
                    Else
                        .CdTituloEPatente = 0
                    End If

                    If rdr.Item("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(rdr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If rdr.Item("Nm_AbreviacaoTituloEPatente") Is DBNull.Value = False Then
                        .NmAbreviacaoTituloEPatente = CStr(rdr.Item("Nm_AbreviacaoTituloEPatente"))
                    Else
                        .NmAbreviacaoTituloEPatente = String.Empty
                    End If

                    If rdr.Item("Nm_TituloEPatente") Is DBNull.Value = False Then
                        .NmTituloEPatente = CStr(rdr.Item("Nm_TituloEPatente"))
                    Else
                        .NmTituloEPatente = String.Empty
                    End If
                    If rdr.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(rdr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lstRetorno.Add(objTituloEPatente)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left in whatever state the caller
            ' set.
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try
        Return lstRetorno
    End Function


    ''' <summary>
    ''' Connection-neutral counterpart of Obter: it rejects 0 the same way and returns Nothing when
    ''' no row is found, but it expects BDados to be open already.
    ''' </summary>
    Friend Function _obter(ByRef CdTituloEPatente As Integer) As TituloEPatenteBO
        If CdTituloEPatente = 0 Then Throw New Exception("Erro na consulta da TituloEPatente, não foi informado o código para pesquisa")
        Dim TituloEPatenteDAL As ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim objRetorno As TituloEPatenteBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rdr = TituloEPatenteDAL._obter(BDados, CdTituloEPatente)
            If rdr.Read Then
                Dim objTituloEPatente As New TituloEPatenteBO(BDados)
                With objTituloEPatente

                    If rdr.Item("Cd_TituloEPatente") Is DBNull.Value = False Then
                        .CdTituloEPatente = CInt(rdr.Item("Cd_TituloEPatente"))
                    Else
                        .CdTituloEPatente = 0
                    End If

                    If rdr.Item("Ic_Sincronizado") Is DBNull.Value = False Then
                        .IcSincronizado = CBool(rdr.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If rdr.Item("Nm_AbreviacaoTituloEPatente") Is DBNull.Value = False Then
                        .NmAbreviacaoTituloEPatente = CStr(rdr.Item("Nm_AbreviacaoTituloEPatente"))
                    Else
                        .NmAbreviacaoTituloEPatente = String.Empty
                    End If

                    If rdr.Item("Nm_TituloEPatente") Is DBNull.Value = False Then
                        .NmTituloEPatente = CStr(rdr.Item("Nm_TituloEPatente"))
                    Else
                        .NmTituloEPatente = String.Empty
                    End If
                    If rdr.Item("No_CheckSum") Is DBNull.Value = False Then
                        .NoCheckSum = CInt(rdr.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                objRetorno = objTituloEPatente
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try
        Return objRetorno
    End Function


    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True, all in one new transaction. An empty list,
    ''' or a list with no updated items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef TituloEPatenteBO As List(Of TituloEPatenteBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed first, so the write
            ' connection can be reopened below while the TransactionScope is ambient.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction separate from any ambient one the caller has. If
            ' any _salvar throws, Complete is never reached and disposing the scope rolls back
            ' every save made in this loop.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each BO is rebound to this object's BancoDeDados before saving, so every write
                ' goes through the connection opened inside the scope.
                For Each TituloEPatente As TituloEPatenteBO In TituloEPatenteBO
                    If TituloEPatente.FoiAtualizado = True Then
                        TituloEPatente.DefinirBDados(BDados)
                        TituloEPatente._salvar()
                    End If
                Next
                ' Complete is the last step inside the Using, so the transaction commits only
                ' after every selected item has saved without error.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of Salvar. It always saves the given BO, whatever FoiAtualizado holds,
    ''' inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TituloEPatenteBO As TituloEPatenteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TituloEPatenteBO.DefinirBDados(BDados)
                TituloEPatenteBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to run the permission check, which uses the "Alterar" name, then
    ''' returns an unsaved BO bound to BDados. Finally still closes the connection after the Return
    ''' value has been built.
    ''' </summary>
    Public Function Novo() As TituloEPatenteBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TituloEPatenteBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. Unlike Salvar and Excluir, it runs on the plain
    ''' connection with no TransactionScope of its own.
    ''' </summary>
    Public Function Incluir(ByRef TituloEPatente As TituloEPatenteBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TituloEPatente.DefinirBDados(BDados)
            Return TituloEPatente._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the "Alterar" permission, binds the BO to BDados and calls _alterar on the connection
    ''' opened here, without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef TituloEPatente As TituloEPatenteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TituloEPatente.DefinirBDados(BDados)
            TituloEPatente._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, so a failure on any item rolls back
    ''' the earlier deletes. IcSincronizando is accepted but not read in this method.
    ''' </summary>
    Public Sub Excluir(ByRef TituloEPatenteBO As List(Of TituloEPatenteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Same order as Salvar: the check connection is closed, then the scope is created, and
            ' the connection is reopened inside it.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ' Unlike the batch Salvar, this loop does not look at FoiAtualizado; every item in
                ' the list is deleted.
                For Each TituloEPatente As TituloEPatenteBO In TituloEPatenteBO
                    TituloEPatente.DefinirBDados(BDados)
                    TituloEPatente._excluir()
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
    ''' Single-item delete with the same permission check and RequiresNew transaction as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef TituloEPatenteBO As TituloEPatenteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TituloEPatenteBO.DefinirBDados(BDados)
                TituloEPatenteBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Gets a UsuarioBO for the current user first, so it needs BDados to be usable when called. It
    ''' returns True for each of the five names listed and throws ErroGenericoException for any
    ''' other name. For example, "Excluir" returns True, while "Imprimir" does not match the
    ''' "Impremir" case and throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim IcTemPermissao As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                IcTemPermissao = True
            Case "Incluir"
                IcTemPermissao = True
            Case "Alterar"
                IcTemPermissao = True
            Case "Excluir"
                IcTemPermissao = True
            Case "Impremir"
                IcTemPermissao = True
            Case Else
                ' Unknown method names raise an error instead of returning False, so the callers'
                ' "Not _acessoPermitido" branches only run if a listed case ever sets
                ' IcTemPermissao to False.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select
        Return IcTemPermissao
    End Function

End Class
