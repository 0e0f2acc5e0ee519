' Business-layer access to card reconciler records. Each public method opens the shared
' BancoDeDados connection, checks an operation name with _acessoPermitido, and then hands the work
' to the DAL built by FabricaDeDados or to the record's own _salvar, _incluir, _alterar or
' _excluir; the connection is closed in Finally. Reads turn DAL data readers into
' ConciliadoraCartaoBO objects and replace database nulls with 0 or an empty string. The Salvar
' and Excluir overloads run inside a new TransactionScope, while Incluir and Alterar run without
' one. The Friend query methods never open or close the connection, so they can run on a
' connection that another business object already holds.
Imports System.Transactions

Imports BriviLio.Valor.Comum

''' <summary>
''' An instance is bound to one database handle and one user for its whole life, and neither can be
''' replaced, because both properties are read-only.
''' </summary>
Public Class ConciliadoraCartaoBP


    ''' <summary>
    ''' Connection wrapper used by every operation. It is passed to each BO through DefinirBDados or
    ''' the BO constructor, so objects read or written here work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User that each permission check resolves through Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As UsuarioVO


    ''' <summary>
    ''' Always throws, so an instance can only come from the overloads that supply a module or a
    ''' ready BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConciliadoraCartaoBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados built for that same module, with an empty
        ' second argument. A module that is not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Acesso
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Acesso, "")
            Case Comum.Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackOffice, "")
            Case Comum.Enumerador.ModuloSistema.Importador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Importador, "")
            Case Comum.Enumerador.ModuloSistema.ControlePagamentos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControlePagamentos, "")
            Case Comum.Enumerador.ModuloSistema.BASE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BASE, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance shares its connection and
    ''' any transaction open on it. Together with _consultar and _obter, which never open or close
    ''' the connection, this lets other business code read these records in the middle of its own
    ''' work.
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

    Public Event AndamentoConciliadoraCartao(ByVal DsAndamento As String)

#Region "Consultar"
    ''' <summary>
    ''' Returns the records the DAL gives for the code; with the default 0, the DAL's own rule
    ''' decides which rows come back. An empty result set yields an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdConciliadoraCartao As Integer = 0) As List(Of ConciliadoraCartaoBO)
        Dim oConciliadoraCartaoDAL As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim _listaConciliadoraCartaoBO As New List(Of ConciliadoraCartaoBO)

        Try
            ' Opened before the permission check, because _acessoPermitido resolves the user
            ' through BDados.
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oDataReader = oConciliadoraCartaoDAL._consultar(BDados, CdConciliadoraCartao)
            Do While oDataReader.Read
                Dim oConciliadoraCartao As New ConciliadoraCartaoBO(BDados)
                With oConciliadoraCartao
                    ' Database nulls become defaults: a null code or checksum reads as 0 and a
                    ' null name as String.Empty. A row with all three columns null therefore gives
                    ' a BO holding 0, an empty name and 0.
                    If oDataReader.Item("Cd_ConciliadoraCartao") Is DBNull.Value Then
                        .CdConciliadoraCartao = 0
                    Else
                        .CdConciliadoraCartao = CInt(oDataReader.Item("Cd_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("Nm_ConciliadoraCartao") Is DBNull.Value Then
                        .NmConciliadoraCartao = String.Empty
                    Else
                        .NmConciliadoraCartao = CStr(oDataReader.Item("Nm_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(oDataReader.Item("No_CheckSum"))
                    End If
                End With
                _listaConciliadoraCartaoBO.Add(oConciliadoraCartao)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection closes before the reader does. Both steps run whether the read
            ' finished or threw.
            BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
        Return _listaConciliadoraCartaoBO
    End Function

    ''' <summary>
    ''' Code 0 is refused before any database work. Only the first row the DAL returns is used, and
    ''' if there is none the result is Nothing, so callers must check for it.
    ''' </summary>
    Public Function Obter(ByRef CdConciliadoraCartao As Integer) As ConciliadoraCartaoBO
        If (CdConciliadoraCartao = 0) Then
            Throw New Exception("Erro na consulta da ConciliadoraCartao, não foi informado o código para pesquisa")
        End If

        Dim oConciliadoraCartaoDAL As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL
        Dim oDataReader As Common.DbDataReader
        Dim oConciliadoraCartaoBO As ConciliadoraCartaoBO = Nothing

        Try
            BDados.AbrirConexao()

            If (Not _acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oDataReader = oConciliadoraCartaoDAL._obter(BDados, CdConciliadoraCartao)
            ' Read is called once, so any further rows the DAL might return are ignored.
            If oDataReader.Read Then
                Dim oConciliadoraCartao As New ConciliadoraCartaoBO(BDados)
                With oConciliadoraCartao
                    If oDataReader.Item("Cd_ConciliadoraCartao") Is DBNull.Value Then
                        .CdConciliadoraCartao = 0
                    Else
                        .CdConciliadoraCartao = CInt(oDataReader.Item("Cd_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("Nm_ConciliadoraCartao") Is DBNull.Value Then
                        .NmConciliadoraCartao = String.Empty
                    Else
                        .NmConciliadoraCartao = CStr(oDataReader.Item("Nm_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(oDataReader.Item("No_CheckSum"))
                    End If
                End With
                oConciliadoraCartaoBO = oConciliadoraCartao
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
        Return oConciliadoraCartaoBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but BDados is never opened or closed, so the caller must already
    ''' hold an open connection. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdConciliadoraCartao As Integer = 0) As List(Of ConciliadoraCartaoBO)
        Dim oConciliadoraCartaoDAL As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL
        Dim oDataReader As Common.DbDataReader = Nothing
        Dim _listaConciliadoraCartaoBO As New List(Of ConciliadoraCartaoBO)

        Try
            If (Not _acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oDataReader = oConciliadoraCartaoDAL._consultar(BDados, CdConciliadoraCartao)
            Do While oDataReader.Read
                Dim oConciliadoraCartao As New ConciliadoraCartaoBO(BDados)
                With oConciliadoraCartao
                    If oDataReader.Item("Cd_ConciliadoraCartao") Is DBNull.Value Then
                        .CdConciliadoraCartao = 0
                    Else
                        .CdConciliadoraCartao = CInt(oDataReader.Item("Cd_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("Nm_ConciliadoraCartao") Is DBNull.Value Then
                        .NmConciliadoraCartao = String.Empty
                    Else
                        .NmConciliadoraCartao = CStr(oDataReader.Item("Nm_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(oDataReader.Item("No_CheckSum"))
                    End If
                End With
                _listaConciliadoraCartaoBO.Add(oConciliadoraCartao)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
        Return _listaConciliadoraCartaoBO
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter. It also refuses code 0 and returns Nothing when no row is
    ''' found, and it expects an open connection from the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdConciliadoraCartao As Integer) As ConciliadoraCartaoBO
        If (CdConciliadoraCartao = 0) Then
            Throw New Exception("Erro na consulta da ConciliadoraCartao, não foi informado o código para pesquisa")
        End If

        Dim oConciliadoraCartaoDAL As IConciliadoraCartaoDAL = FabricaDeDados.FabricarConciliadoraCartaoDAL
        Dim oDataReader As Common.DbDataReader
        Dim oConciliadoraCartaoBO As ConciliadoraCartaoBO = Nothing

        Try
            If (Not _acessoPermitido("Consultar")) Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oDataReader = oConciliadoraCartaoDAL._obter(BDados, CdConciliadoraCartao)
            If oDataReader.Read Then
                Dim oConciliadoraCartao As New ConciliadoraCartaoBO(BDados)
                With oConciliadoraCartao
                    If oDataReader.Item("Cd_ConciliadoraCartao") Is DBNull.Value Then
                        .CdConciliadoraCartao = 0
                    Else
                        .CdConciliadoraCartao = CInt(oDataReader.Item("Cd_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("Nm_ConciliadoraCartao") Is DBNull.Value Then
                        .NmConciliadoraCartao = String.Empty
                    Else
                        .NmConciliadoraCartao = CStr(oDataReader.Item("Nm_ConciliadoraCartao"))
                    End If
                    If oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CInt(oDataReader.Item("No_CheckSum"))
                    End If
                End With
                oConciliadoraCartaoBO = oConciliadoraCartao
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oDataReader IsNot Nothing Then
                oDataReader.Close()
            End If
        End Try
        Return oConciliadoraCartaoBO
    End Function

#End Region

#Region "Atualizar"

    ''' <summary>
    ''' Saves the batch all-or-nothing: if any _salvar throws, Complete is never reached and
    ''' disposing the scope rolls back the earlier saves. Items whose FoiAtualizado is false are
    ''' skipped, so a list with no changes issues no writes.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliadoraCartaoBO As List(Of ConciliadoraCartaoBO))
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed here and reopened inside the
            ' scope. That way the connection doing the writes is opened within the new transaction
            ' rather than before it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' one, so this batch commits or rolls back independently of the caller's work.
            Using oTx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oConciliadoraCartao As ConciliadoraCartaoBO In ConciliadoraCartaoBO
                    If (oConciliadoraCartao.FoiAtualizado) Then
                        ' Each BO is rebound to this instance's connection before saving, since it
                        ' may have been loaded through a different BancoDeDados.
                        oConciliadoraCartao.DefinirBDados(BDados)
                        oConciliadoraCartao._salvar()
                    End If
                Next
                ' Marks the scope for commit only after every item has been processed without an
                ' exception.
                oTx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection in every outcome,
            ' including a failed permission check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form of Salvar. Unlike the list overload, it saves without checking
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using oTx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ConciliadoraCartaoBO.DefinirBDados(BDados)
                ConciliadoraCartaoBO._salvar()
                oTx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Operações Básicas"

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir. The new BO is bound to BDados, and Finally
    ''' closes the connection after the return value is built.
    ''' </summary>
    Public Function Novo() As ConciliadoraCartaoBO
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ConciliadoraCartaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever _incluir returns. The insert runs on the plain connection, outside any
    ''' TransactionScope created here.
    ''' </summary>
    Public Function Incluir(ByRef ConciliadoraCartao As ConciliadoraCartaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Incluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ConciliadoraCartao.DefinirBDados(BDados)
            Incluir = ConciliadoraCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this runs on the plain connection without a TransactionScope of its own. The
    ''' BO is rebound to BDados first.
    ''' </summary>
    Public Sub Alterar(ByRef ConciliadoraCartao As ConciliadoraCartaoBO)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ConciliadoraCartao.DefinirBDados(BDados)
            ConciliadoraCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every listed record inside one new transaction, so a failure on any item rolls back
    ''' the items already deleted. The connection is reopened inside the scope, as in Salvar.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliadoraCartaoBO As List(Of ConciliadoraCartaoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using oTx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oConciliadoraCartao As ConciliadoraCartaoBO In ConciliadoraCartaoBO
                    oConciliadoraCartao.DefinirBDados(BDados)
                    oConciliadoraCartao._excluir()
                Next
                oTx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete, wrapped in its own RequiresNew transaction so that it is independent
    ''' of any transaction the caller has open.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliadoraCartaoBO As ConciliadoraCartaoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using oTx As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ConciliadoraCartaoBO.DefinirBDados(BDados)
                ConciliadoraCartaoBO._excluir()
                oTx.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Segurança"

    ''' <summary>
    ''' Resolves the user with Contexto._obterUsuario on BDados, and every caller opens the
    ''' connection before calling it. Each of the five known operation names returns True. Any other
    ''' name throws, so a misspelled name at a call site fails at run time instead of quietly
    ''' denying access.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim bRetorno As Boolean = False
        Dim oUsuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                bRetorno = True
            Case "Incluir"
                bRetorno = True
            Case "Alterar"
                bRetorno = True
            Case "Excluir"
                bRetorno = True
            Case "Imprimir"
                bRetorno = True
            Case Else
                ' The offending operation name is built into the message, so the error shows which
                ' call site passed an unknown name.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return bRetorno
    End Function

#End Region

End Class
