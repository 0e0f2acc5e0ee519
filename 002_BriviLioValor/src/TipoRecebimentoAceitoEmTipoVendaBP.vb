' Business layer for the records that link a receipt type to a sale type for a user, each keyed by
' three codes and carrying a sync flag and a checksum. Public methods open the shared BancoDeDados
' connection, run the permission gate _acessoPermitido, then either read rows through the DAL from
' FabricaDeDados and map them into TipoRecebimentoAceitoEmTipoVendaBO objects, or bind each BO to
' the same BancoDeDados and call its own _salvar, _incluir, _alterar or _excluir. Batch saves and
' deletes run inside a new TransactionScope so the whole batch commits or rolls back together.
' Friend _consultar and _obter skip opening and closing the connection, so they only work inside a
' connection another caller already opened.
Imports System.Transactions
Public Class TipoRecebimentoAceitoEmTipoVendaBP

    ''' <summary>
    ''' Connection wrapper shared by every call on this instance and handed to each BO it creates or
    ''' saves, so BOs and DAL calls use one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so the instance must be built with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoRecebimentoAceitoEmTipoVendaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Only the modules listed in the Case get a new BancoDeDados for that module; for any other
    ''' module _BDados is left unset while the user is still stored.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorWindowns, Comum.Enumerador.ModuloSistema.ValorFrotaWindows, Comum.Enumerador.ModuloSistema.ValorSincronizadorLocal, Comum.Enumerador.ModuloSistema.ValorSincronizadorServidor, Comum.Enumerador.ModuloSistema.ValorPDVeGAB, Comum.Enumerador.ModuloSistema.ValorDispMovel, Comum.Enumerador.ModuloSistema.ValorFidelidade, Comum.Enumerador.ModuloSistema.ValorPosSitef, Comum.Enumerador.ModuloSistema.ValorGerencial5, Comum.Enumerador.ModuloSistema.ValorPDV5, Comum.Enumerador.ModuloSistema.ValorGAB5
                Me._BDados = New BancoDeDados((NoModuloSistema), "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by another component so this class works on its connection
    ''' instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get

    End Property

    Public Event AndamentoTipoRecebimentoAceitoEmTipoVenda(ByVal DsAndamento As String)

    ''' <summary>
    ''' Each optional filter defaults to 0 and is passed unchanged to the DAL, which decides how a
    ''' zero filter is treated; returns an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoVenda As Integer = 0) As List(Of TipoRecebimentoAceitoEmTipoVendaBO)

        Dim TipoRecebimentoAceitoEmTipoVendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()

        Dim dr As Common.DbDataReader = Nothing

        Dim ListaTipoRecebimentoAceitoEmTipoVendaBO As List(Of TipoRecebimentoAceitoEmTipoVendaBO) = New List(Of TipoRecebimentoAceitoEmTipoVendaBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido also
            ' uses BDados to resolve the user.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoRecebimentoAceitoEmTipoVendaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

            ' Every row becomes a new BO bound to the same BancoDeDados, so later saves from those
            ' objects reuse this connection wrapper.
            Do While dr.Read

                Dim TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(Me.BDados)

                With TipoRecebimentoAceitoEmTipoVendaBO

                    ' A NULL column assigns Nothing, which for these Integer, Byte and Boolean
                    ' properties means 0 or False; for example a NULL Cd_TipoVenda reads back as
                    ' 0, the same as a stored 0.
                    If Not (dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not (dr.Item("Cd_TipoRecebimento") Is DBNull.Value) Then .CdTipoRecebimento = CByte(dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not (dr.Item("Cd_TipoVenda") Is DBNull.Value) Then .CdTipoVenda = CInt(dr.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing

                    If Not (dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not (dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

                ListaTipoRecebimentoAceitoEmTipoVendaBO.Add(TipoRecebimentoAceitoEmTipoVendaBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally

            ' Runs on success and on failure, so the connection is closed after every call; the
            ' reader is then closed if it was obtained.
            Me.BDados.FecharConexao()

            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If

        End Try

        Return ListaTipoRecebimentoAceitoEmTipoVendaBO

    End Function

    ''' <summary>
    ''' Throws only when all three codes are 0, because the And joins all three tests; for example
    ''' (0, 0, 5) passes and is searched.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As TipoRecebimentoAceitoEmTipoVendaBO

        If CdPessoaUsuaria = 0 And CdTipoRecebimento = 0 And CdTipoVenda = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimentoAceitoEmTipoVenda, não foi informado o código para pesquisa")
        End If

        Dim TipoRecebimentoAceitoEmTipoVendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()

        Dim dr As Common.DbDataReader
        Dim TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoRecebimentoAceitoEmTipoVendaDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

            ' Only the first row is read; with no row the method returns Nothing, so callers must
            ' test the result.
            If dr.Read Then

                TipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(Me.BDados)

                With TipoRecebimentoAceitoEmTipoVendaBO

                    If Not (dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not (dr.Item("Cd_TipoRecebimento") Is DBNull.Value) Then .CdTipoRecebimento = CByte(dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not (dr.Item("Cd_TipoVenda") Is DBNull.Value) Then .CdTipoVenda = CInt(dr.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing

                    If Not (dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not (dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex

        Finally

            Me.BDados.FecharConexao()

            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If

        End Try

        Return TipoRecebimentoAceitoEmTipoVendaBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but it neither opens nor closes the connection, so the caller must
    ''' already hold an open BDados connection and keeps ownership of it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoRecebimento As Byte = 0, Optional ByVal CdTipoVenda As Integer = 0) As List(Of TipoRecebimentoAceitoEmTipoVendaBO)

        Dim TipoRecebimentoAceitoEmTipoVendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()

        Dim dr As Common.DbDataReader = Nothing

        Dim ListaTipoRecebimentoAceitoEmTipoVendaBO As List(Of TipoRecebimentoAceitoEmTipoVendaBO) = New List(Of TipoRecebimentoAceitoEmTipoVendaBO)

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoRecebimentoAceitoEmTipoVendaDAL._consultar(Me.BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

            Do While dr.Read

                Dim TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(Me.BDados)

                With TipoRecebimentoAceitoEmTipoVendaBO

                    If Not (dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not (dr.Item("Cd_TipoRecebimento") Is DBNull.Value) Then .CdTipoRecebimento = CByte(dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not (dr.Item("Cd_TipoVenda") Is DBNull.Value) Then .CdTipoVenda = CInt(dr.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing

                    If Not (dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not (dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

                ListaTipoRecebimentoAceitoEmTipoVendaBO.Add(TipoRecebimentoAceitoEmTipoVendaBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally

            ' Only the reader is closed here; the connection stays open for the caller that opened
            ' it.
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If

        End Try

        Return ListaTipoRecebimentoAceitoEmTipoVendaBO

    End Function

    ''' <summary>
    ''' Keyed lookup like Obter without connection handling; needs an open connection from the
    ''' caller and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoRecebimento As Byte, ByRef CdTipoVenda As Integer) As TipoRecebimentoAceitoEmTipoVendaBO

        If CdPessoaUsuaria = 0 And CdTipoRecebimento = 0 And CdTipoVenda = 0 Then
            Throw New Exception("Erro na consulta da TipoRecebimentoAceitoEmTipoVenda, não foi informado o código para pesquisa")
        End If

        Dim TipoRecebimentoAceitoEmTipoVendaDAL As ITipoRecebimentoAceitoEmTipoVendaDAL = FabricaDeDados.FabricarTipoRecebimentoAceitoEmTipoVendaDAL()

        Dim dr As Common.DbDataReader
        Dim TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = TipoRecebimentoAceitoEmTipoVendaDAL._obter(Me.BDados, CdPessoaUsuaria, CdTipoRecebimento, CdTipoVenda)

            If dr.Read Then

                TipoRecebimentoAceitoEmTipoVendaBO = New TipoRecebimentoAceitoEmTipoVendaBO(Me.BDados)

                With TipoRecebimentoAceitoEmTipoVendaBO

                    If Not (dr.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not (dr.Item("Cd_TipoRecebimento") Is DBNull.Value) Then .CdTipoRecebimento = CByte(dr.Item("Cd_TipoRecebimento")) Else .CdTipoRecebimento = Nothing
                    If Not (dr.Item("Cd_TipoVenda") Is DBNull.Value) Then .CdTipoVenda = CInt(dr.Item("Cd_TipoVenda")) Else .CdTipoVenda = Nothing

                    If Not (dr.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not (dr.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = Nothing

                End With

            End If

        Catch ex As Exception
            Throw ex

        Finally

            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If

        End Try

        Return TipoRecebimentoAceitoEmTipoVendaBO

    End Function

    ''' <summary>
    ''' Saves a batch atomically: either every changed BO is written or, when any save throws, none
    ''' are.
    ''' </summary>
    Public Sub Salvar(ByRef TipoRecebimentoAceitoEmTipoVendaBO As List(Of TipoRecebimentoAceitoEmTipoVendaBO))

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed first, and a new one is
            ' opened inside the scope so that it is created within the scope's ambient
            ' transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any transaction already open around
            ' the caller, so an outer rollback does not undo this batch and this batch does not
            ' join it.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each TipoRecebimentoAceitoEmTipoVendaBO1 As TipoRecebimentoAceitoEmTipoVendaBO In TipoRecebimentoAceitoEmTipoVendaBO

                    ' Only BOs flagged FoiAtualizado are written; unchanged items are skipped and
                    ' an empty list commits nothing.
                    If TipoRecebimentoAceitoEmTipoVendaBO1.FoiAtualizado Then
                        ' Rebinding each BO to this class's BancoDeDados makes _salvar run on the
                        ' connection opened inside the scope, even for BOs created elsewhere.
                        TipoRecebimentoAceitoEmTipoVendaBO1.DefinirBDados(Me.BDados)
                        TipoRecebimentoAceitoEmTipoVendaBO1._salvar()
                    End If

                Next

                ' Reached only when every save succeeded; if an exception leaves the Using block
                ' first, disposing the scope without Complete rolls the transaction back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object save in its own new transaction; unlike the list overload it calls _salvar
    ''' whatever the value of FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                TipoRecebimentoAceitoEmTipoVendaBO.DefinirBDados(Me.BDados)
                TipoRecebimentoAceitoEmTipoVendaBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check; the returned BO is bound to BDados
    ''' but nothing is written until it is saved or included.
    ''' </summary>
    Public Function Novo() As TipoRecebimentoAceitoEmTipoVendaBO

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoRecebimentoAceitoEmTipoVendaBO(Me.BDados)

        Catch ex As Exception
            Throw ex

        Finally

            ' The Finally runs after the Return inside Try, so the connection is closed before the
            ' caller receives the new BO.
            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns, assigned through the function name; it runs
    ''' without a TransactionScope, on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoRecebimentoAceitoEmTipoVenda As TipoRecebimentoAceitoEmTipoVendaBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoRecebimentoAceitoEmTipoVenda.DefinirBDados(Me.BDados)
            Incluir = TipoRecebimentoAceitoEmTipoVenda._incluir()

        Catch ex As Exception
            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates a single BO on the open connection without a TransactionScope; any transaction comes
    ''' only from the caller's surrounding context.
    ''' </summary>
    Public Sub Alterar(ByRef TipoRecebimentoAceitoEmTipoVenda As TipoRecebimentoAceitoEmTipoVendaBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoRecebimentoAceitoEmTipoVenda.DefinirBDados(Me.BDados)
            TipoRecebimentoAceitoEmTipoVenda._alterar()

        Catch ex As Exception
            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, so a failure on any item rolls back
    ''' the deletions already made in that batch.
    ''' </summary>
    Public Sub Excluir(ByRef TipoRecebimentoAceitoEmTipoVendaBO As List(Of TipoRecebimentoAceitoEmTipoVendaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.AbrirConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Each BO is rebound to BDados before _excluir so the delete runs on the
                ' connection opened inside the scope.
                For Each TipoRecebimentoAceitoEmTipoVenda1 As TipoRecebimentoAceitoEmTipoVendaBO In TipoRecebimentoAceitoEmTipoVendaBO
                    TipoRecebimentoAceitoEmTipoVenda1.DefinirBDados(Me.BDados)
                    TipoRecebimentoAceitoEmTipoVenda1._excluir()

                Next

                ' Commits the deletions only after the whole loop succeeds; leaving the Using
                ' block early rolls them back.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Same as the list overload for a single BO: the permission connection is closed, then
    ''' reopened inside a new TransactionScope before the delete.
    ''' </summary>
    Public Sub Excluir(ByRef TipoRecebimentoAceitoEmTipoVendaBO As TipoRecebimentoAceitoEmTipoVendaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                TipoRecebimentoAceitoEmTipoVendaBO.DefinirBDados(Me.BDados)
                TipoRecebimentoAceitoEmTipoVendaBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Central permission gate called by every public and Friend method. The user is resolved
    ''' through Contexto from the stored UsuarioVO and BDados, so that lookup needs BDados and can
    ''' raise its own errors before any name is checked. Each of the five known method names returns
    ''' True, and any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                ' An unknown method name raises this exception, so the False branches in the
                ' callers are reached only if this method returns False.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select

        Return AcessoPermitido

    End Function

End Class
