' Gives callers read, save, insert, update and delete operations for ProdutoTerminal records, each
' going through a DAL from FabricaDeDados and a BancoDeDados held by the instance. Public methods
' open the BancoDeDados connection, run _acessoPermitido, do the work and close the connection in
' Finally. The Friend _consultar and _obter skip opening and closing, so a caller must already
' hold an open connection on the same BancoDeDados. Reader rows become ProdutoTerminalBO objects
' with NULL columns mapped to defaults, and writes are delegated to each BO after DefinirBDados
' points it at this instance's BancoDeDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum
Public Class ProdutoTerminalBP
    ''' <summary>
    ''' Database handle used by every method and handed to each ProdutoTerminalBO created or saved
    ''' here; set only by the constructors.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " Construtores "
    ''' <summary>
    ''' Always throws, so an instance can only come from a constructor that supplies a module or a
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoTerminalBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the chosen module, always with an empty second argument.
    ''' Only the eleven listed modules set _BDados; any other value leaves it Nothing for every
    ''' method below.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.OFX
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
            Case Enumerador.ModuloSistema.NFSe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
            Case Enumerador.ModuloSistema.AgenteCorretor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.AgenteCorretor, "")
            Case Enumerador.ModuloSistema.Marketing
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Marketing, "")
            Case Enumerador.ModuloSistema.Gestao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Gestao, "")
            Case Enumerador.ModuloSistema.Administrador
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrador, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so code in the same assembly can run this
    ''' class on its own connection, for instance before calling _consultar or _obter.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region 'Construtores

#Region "Propriedades"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property
#End Region

#Region " Eventos "

    Public Event AndamentoProdutoTerminal(ByVal DsAndamento As String)

#End Region 'Eventos

#Region "Métodos Públicos"

    ''' <summary>
    ''' Reads every row the DAL returns for the two codes and returns one BO per row. The codes are
    ''' passed unchanged, 0 when omitted. An empty result gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoTerminal As Integer = 0) As List(Of ProdutoTerminalBO)
        Dim _ProdutoTerminalDAL = FabricaDeDados.FabricarProdutoTerminalDAL()
        Dim _dr As DbDataReader = Nothing
        Dim ListaProdutoTerminal As New List(Of ProdutoTerminalBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through the same BancoDeDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ProdutoTerminalDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProdutoTerminal)

            ' One BO is added per row read; the loop ends when Read returns False.
            While (_dr.Read())

                ' Each BO is built on this instance's BancoDeDados, so later saves through it use
                ' the same database.
                Dim _ProdutoTerminalBO As New ProdutoTerminalBO(Me.BDados)
                With _ProdutoTerminalBO

                    ' Every column is tested against DBNull before conversion, and NULL becomes 0,
                    ' False or String.Empty. For example, a row with Nm_ProdutoTerminal NULL and
                    ' No_CheckSum 17 yields NmProdutoTerminal "" and NoCheckSum 17.
                    If _dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr("Cd_ProdutoTerminal") IsNot DBNull.Value Then
                        .CdProdutoTerminal = CInt(_dr("Cd_ProdutoTerminal"))
                    Else
                        .CdProdutoTerminal = 0
                    End If

                    If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr("Nm_ProdutoTerminal") IsNot DBNull.Value Then
                        .NmProdutoTerminal = CStr(_dr("Nm_ProdutoTerminal"))
                    Else
                        .NmProdutoTerminal = String.Empty
                    End If

                    If _dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaProdutoTerminal.Add(_ProdutoTerminalBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection opened above is released before the
            ' list is returned or the exception leaves.
            Me.BDados.FecharConexao()

            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return ListaProdutoTerminal
    End Function


    ''' <summary>
    ''' Returns the first row the DAL yields for the pair of codes, or Nothing when the reader is
    ''' empty; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As ProdutoTerminalBO
        ' Rejects only the case where both codes are 0. A call with one of them 0 still reaches
        ' the DAL; for example, (5, 0) is queried.
        If CdPessoaUsuaria = 0 And CdProdutoTerminal = 0 Then Throw New Exception("Erro na consulta da ProdutoTerminal, não foi informado o código para pesquisa")
        Dim _ProdutoTerminalDAL = FabricaDeDados.FabricarProdutoTerminalDAL()
        Dim _dr As DbDataReader
        Dim _ProdutoTerminalBO As ProdutoTerminalBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ProdutoTerminalDAL._obter(Me.BDados, CdPessoaUsuaria, CdProdutoTerminal)

            ' If, not While: at most one BO is built.
            If (_dr.Read()) Then
                _ProdutoTerminalBO = New ProdutoTerminalBO(Me.BDados)
                With _ProdutoTerminalBO

                    If _dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr("Cd_ProdutoTerminal") IsNot DBNull.Value Then
                        .CdProdutoTerminal = CInt(_dr("Cd_ProdutoTerminal"))
                    Else
                        .CdProdutoTerminal = 0
                    End If

                    If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr("Nm_ProdutoTerminal") IsNot DBNull.Value Then
                        .NmProdutoTerminal = CStr(_dr("Nm_ProdutoTerminal"))
                    Else
                        .NmProdutoTerminal = String.Empty
                    End If

                    If _dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return _ProdutoTerminalBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. The caller must
    ''' open BDados first and close it afterwards; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdProdutoTerminal As Integer = 0) As List(Of ProdutoTerminalBO)
        Dim _ProdutoTerminalDAL = FabricaDeDados.FabricarProdutoTerminalDAL()
        Dim _dr As DbDataReader = Nothing
        Dim ListaProdutoTerminal As New List(Of ProdutoTerminalBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the DAL on the caller's connection; it is closed in Finally,
            ' but the connection is left as found.
            _dr = _ProdutoTerminalDAL._consultar(Me.BDados, CdPessoaUsuaria, CdProdutoTerminal)

            While (_dr.Read())

                Dim _ProdutoTerminalBO As New ProdutoTerminalBO(Me.BDados)
                With _ProdutoTerminalBO

                    If _dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr("Cd_ProdutoTerminal") IsNot DBNull.Value Then
                        .CdProdutoTerminal = CInt(_dr("Cd_ProdutoTerminal"))
                    Else
                        .CdProdutoTerminal = 0
                    End If

                    If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr("Nm_ProdutoTerminal") IsNot DBNull.Value Then
                        .NmProdutoTerminal = CStr(_dr("Nm_ProdutoTerminal"))
                    Else
                        .NmProdutoTerminal = String.Empty
                    End If

                    If _dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaProdutoTerminal.Add(_ProdutoTerminalBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return ListaProdutoTerminal
    End Function

    ''' <summary>
    ''' Same checks and mapping as Obter without touching the connection state; it expects BDados to
    ''' be open already and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdProdutoTerminal As Integer) As ProdutoTerminalBO
        If CdPessoaUsuaria = 0 And CdProdutoTerminal = 0 Then Throw New Exception("Erro na consulta da ProdutoTerminal, não foi informado o código para pesquisa")
        Dim _ProdutoTerminalDAL = FabricaDeDados.FabricarProdutoTerminalDAL()
        Dim _dr As DbDataReader
        Dim _ProdutoTerminalBO As ProdutoTerminalBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ProdutoTerminalDAL._obter(Me.BDados, CdPessoaUsuaria, CdProdutoTerminal)

            If (_dr.Read()) Then
                _ProdutoTerminalBO = New ProdutoTerminalBO(Me.BDados)
                With _ProdutoTerminalBO

                    If _dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_dr("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr("Cd_ProdutoTerminal") IsNot DBNull.Value Then
                        .CdProdutoTerminal = CInt(_dr("Cd_ProdutoTerminal"))
                    Else
                        .CdProdutoTerminal = 0
                    End If

                    If _dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_dr("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr("Nm_ProdutoTerminal") IsNot DBNull.Value Then
                        .NmProdutoTerminal = CStr(_dr("Nm_ProdutoTerminal"))
                    Else
                        .NmProdutoTerminal = String.Empty
                    End If

                    If _dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_dr("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try
        Return _ProdutoTerminalBO
    End Function
    ''' <summary>
    ''' Salvar uma Lista de ProdutoTerminal
    ''' </summary>
    ''' <param name="ProdutoTerminalBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ProdutoTerminalBO As List(Of ProdutoTerminalBO))
        ' Saves only the list items whose FoiAtualizado is True and skips the rest. An empty list
        ' just opens and completes an empty scope.
        Try
            Me.BDados.AbrirConexao()

            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check runs outside the transaction, so the connection is closed here
            ' and reopened inside the scope below.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one. If any _salvar
            ' throws, the Using block ends without Complete and the scope rolls back when
            ' disposed.
            Using _Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Opened only after the scope exists, so that a provider that enlists on open
                ' joins this transaction.
                Me.BDados.AbrirConexao()

                For Each ProdutoTerminal As ProdutoTerminalBO In ProdutoTerminalBO
                    If ProdutoTerminal.FoiAtualizado Then
                        ' Points the item at this instance's BancoDeDados, so a BO built elsewhere
                        ' writes through the connection opened just above.
                        ProdutoTerminal.DefinirBDados(Me.BDados)
                        ProdutoTerminal._salvar()
                    End If
                Next

                ' Reached only after every updated item was saved, so either all changes commit or
                ' none do.
                _Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salvar uma ProdutoTerminal
    ''' </summary>
    ''' <param name="ProdutoTerminalBO"></param>
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef ProdutoTerminalBO As ProdutoTerminalBO)
        ' Single-item version of the list save. It does not look at FoiAtualizado, always calls
        ' _salvar, and runs inside its own RequiresNew scope.
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using _Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ProdutoTerminalBO.DefinirBDados(Me.BDados)
                ProdutoTerminalBO._salvar()
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Instanciar uma nova ProdutoTerminal
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As ProdutoTerminalBO
        ' Needs the "Alterar" permission. The connection is opened only for that check and closed
        ' in Finally even after the Return, so the new BO comes back with its BancoDeDados closed.
        Try
            Me.BDados.AbrirConexao()

            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ProdutoTerminalBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Realiza inclusão direta de ProdutoTerminal no banco de dados
    ''' </summary>
    ''' <param name="ProdutoTerminal"></param>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef ProdutoTerminal As ProdutoTerminalBO) As Integer
        ' Inserts without a TransactionScope; the connection stays open only for the duration of
        ' the call.
        Try
            Me.BDados.AbrirConexao()

            If Not (Me._acessoPermitido("Incluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ProdutoTerminal.DefinirBDados(Me.BDados)
            ' The Integer produced by _incluir is passed straight back to the caller.
            Return ProdutoTerminal._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Realiza alteração direta de ProdutoTerminal no banco de dados
    ''' </summary>
    ''' <param name="ProdutoTerminal"></param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef ProdutoTerminal As ProdutoTerminalBO)
        ' Updates directly through _alterar with no TransactionScope, so the change is not grouped
        ' with any other write made here.
        Try
            Me.BDados.AbrirConexao()

            If Not (Me._acessoPermitido("Alterar")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ProdutoTerminal.DefinirBDados(Me.BDados)
            ProdutoTerminal._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Excluir uma Lista de ProdutoTerminal
    ''' </summary>
    ''' <param name="ProdutoTerminalBO"></param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ProdutoTerminalBO As List(Of ProdutoTerminalBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Deletes every item in the list, whatever its FoiAtualizado state, inside one RequiresNew
        ' scope. A failure on any item leaves Complete uncalled, and the whole batch rolls back.
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using _Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope for the same reason as in the list Salvar.
                Me.BDados.AbrirConexao()

                For Each ProdutoTerminal As ProdutoTerminalBO In ProdutoTerminalBO
                    ProdutoTerminal.DefinirBDados(Me.BDados)
                    ProdutoTerminal._excluir()
                Next

                _Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Exclusão física da ProdutoTerminal do banco de dados
    ''' </summary>
    ''' <param name="ProdutoTerminalBO"></param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef ProdutoTerminalBO As ProdutoTerminalBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete wrapped in its own RequiresNew scope, so the deletion commits only
        ' when _excluir returns without throwing.
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using _Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ProdutoTerminalBO.DefinirBDados(Me.BDados)
                ' DefinirBDados on the line above must run first, so that _excluir uses the
                ' connection opened inside this scope.
                ProdutoTerminalBO._excluir()
                _Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region 'Métodos Públicos

#Region "Métodos Privados"

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five listed names returns True, and any
    ''' other name throws ErroGenericoException with that name in the message, so callers must pass
    ''' one of these exact strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        ' Runs on every check, before the name is examined, so the connection must be open even
        ' for a name that later throws.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"
                _permitido = True

            Case "Incluir"
                _permitido = True

            Case "Alterar"
                _permitido = True

            Case "Excluir"
                _permitido = True

            Case "Impremir"
                _permitido = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return _permitido
    End Function

#End Region 'Métodos Privados

End Class
