' Reads and writes loyalty accounts (ContaFidelidadeBO) on behalf of a user, through one
' BancoDeDados chosen when the object is built. Each read opens the connection, checks the
' requested operation with _acessoPermitido, gets a DbDataReader from the DAL built by
' FabricaDeDados, and copies each row into a ContaFidelidadeBO, replacing DBNull with 0, empty
' text or False. Writes check permission on one connection, close it, then reopen it inside a new
' TransactionScope and hand the same BancoDeDados to each BO through DefinirBDados before calling
' its own save or delete. Public methods open and close the connection themselves, while the
' Friend _consultar and _obter expect the caller to have it open already.
Imports System.Transactions

Public Class ContaFidelidadeBP
    ''' <summary>
    ''' Holds the database access object shared with every ContaFidelidadeBO created or saved here;
    ''' it is set once, by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user on whose behalf calls are made; _acessoPermitido passes it to
    ''' Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    '''<exclude/>
    Public Sub New()
        ' Always throws, so the class can only be built with a module, or with an existing
        ' BancoDeDados through the Friend constructor.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContaFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    '''<exclude/>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets a new BancoDeDados for that same module, always with an empty
        ' second argument; an enum value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.CTeSVR
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTeSVR, "")
            Case Comum.Enumerador.ModuloSistema.NFeSVR
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFeSVR, "")
            Case Comum.Enumerador.ModuloSistema.DA
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DA, "")
            Case Comum.Enumerador.ModuloSistema.Site
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Site, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly pass in a BancoDeDados it already holds, so this class works
    ''' on that object and its connection state rather than on a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#Region "Propriedades"
    ''' <summary>
    ''' Every method reads the database object through this property, so all of them act on the
    ''' instance fixed by the constructor.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Delegates de Eventos"
    ''' <summary>
    ''' Progress callbacks receive one text argument describing the current step.
    ''' </summary>
    Public Delegate Sub AndamentoContaFidelidadeEventHandler(ByVal DsAndamento As String)
#End Region

#Region "Eventos"
    Public Event AndamentoContaFidelidade As AndamentoContaFidelidadeEventHandler

#End Region

    ''' <summary>
    ''' Zero and empty-string arguments are passed unchanged to the DAL, which decides how they
    ''' filter; if no row comes back, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdClienteFidelidade As Integer = 0,
                                    Optional ByVal CdContaFidelidade As Integer = 0,
                                    Optional ByVal CdVeiculo As String = "",
                                    Optional ByVal NoTipoContaFidelidade As Integer = 0) As List(Of ContaFidelidadeBO)

        Dim ContaFidelidadeDAL As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Dim ContaFidelidadeBOCollection As New List(Of ContaFidelidadeBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = ContaFidelidadeDAL._consultar(BDados, CdClienteFidelidade, CdContaFidelidade, CdVeiculo, NoTipoContaFidelidade)
            While Reader.Read
                ' Each BO is built with the same BDados, so later calls made on it from this
                ' object use that connection.
                Dim ContaFidelidadeBO As New ContaFidelidadeBO(BDados)
                With ContaFidelidadeBO
                    ' Every column follows the same rule: a DBNull becomes the type's neutral
                    ' value. For example, a row with Cd_Veiculo null and No_CheckSum 42 gives
                    ' CdVeiculo = "" and NoCheckSum = 42.
                    If Reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Reader("Cd_ContaFidelidade") IsNot DBNull.Value Then
                        .CdContaFidelidade = Reader("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Reader("Cd_Veiculo") IsNot DBNull.Value Then
                        .CdVeiculo = Reader("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Reader("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = Reader("No_TipoContaFidelidade")
                    Else
                        .NoTipoContaFidelidade = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ContaFidelidadeBOCollection.Add(ContaFidelidadeBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' This runs on success and on failure alike. It closes the connection first and then
            ' the reader, if the DAL returned one.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ContaFidelidadeBOCollection
    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any database access. A code with no matching row returns
    ''' Nothing rather than throwing.
    ''' </summary>
    Public Function Obter(ByRef CdContaFidelidade As Integer) As ContaFidelidadeBO

        If CdContaFidelidade = 0 Then
            Throw New System.Exception("Erro na consulta da ContaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim ContaFidelidadeDAL As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()
        Dim Reader As System.Data.Common.DbDataReader
        Dim ContaFidelidadeBO As ContaFidelidadeBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = ContaFidelidadeDAL._obter(BDados, CdContaFidelidade)
            ' Only the first row is mapped; any further rows the reader may hold are ignored.
            If Reader.Read() Then
                ContaFidelidadeBO = New ContaFidelidadeBO(BDados)
                With ContaFidelidadeBO
                    If Reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Reader("Cd_ContaFidelidade") IsNot DBNull.Value Then
                        .CdContaFidelidade = Reader("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Reader("Cd_Veiculo") IsNot DBNull.Value Then
                        .CdVeiculo = Reader("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Reader("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = Reader("No_TipoContaFidelidade")
                    Else
                        .NoTipoContaFidelidade = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed even when the permission check or the mapping throws, so
            ' callers never receive it open.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ContaFidelidadeBO
    End Function

    '''<exclude/>
    Friend Function _consultar(Optional ByVal CdClienteFidelidade As Integer = 0,
                                    Optional ByVal CdContaFidelidade As Integer = 0,
                                    Optional ByVal CdVeiculo As String = "",
                                    Optional ByVal NoTipoContaFidelidade As Integer = 0) As List(Of ContaFidelidadeBO)

        ' Unlike Consultar, this neither opens nor closes the connection. The caller must already
        ' have BDados open, for example within its own transaction, and only the reader is closed
        ' here.
        Dim ContaFidelidadeDAL As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Dim ContaFidelidadeBOCollection As New List(Of ContaFidelidadeBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Filters and row mapping are the same as in Consultar, so any change to one should be
            ' made in both.
            Reader = ContaFidelidadeDAL._consultar(BDados, CdClienteFidelidade, CdContaFidelidade, CdVeiculo, NoTipoContaFidelidade)
            While Reader.Read
                Dim ContaFidelidadeBO As New ContaFidelidadeBO(BDados)
                With ContaFidelidadeBO
                    If Reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Reader("Cd_ContaFidelidade") IsNot DBNull.Value Then
                        .CdContaFidelidade = Reader("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Reader("Cd_Veiculo") IsNot DBNull.Value Then
                        .CdVeiculo = Reader("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Reader("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = Reader("No_TipoContaFidelidade")
                    Else
                        .NoTipoContaFidelidade = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ContaFidelidadeBOCollection.Add(ContaFidelidadeBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ContaFidelidadeBOCollection
    End Function

    '''<exclude/>
    Friend Function _obter(ByRef CdContaFidelidade As Integer) As ContaFidelidadeBO

        ' The same zero-code guard as Obter; like _consultar, this depends on the caller's open
        ' connection and leaves it open.
        If CdContaFidelidade = 0 Then
            Throw New System.Exception("Erro na consulta da ContaFidelidade, não foi informado o código para pesquisa")
        End If

        Dim ContaFidelidadeDAL As IContaFidelidadeDAL = FabricaDeDados.FabricarContaFidelidadeDAL()
        Dim Reader As System.Data.Common.DbDataReader
        Dim ContaFidelidadeBO As ContaFidelidadeBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = ContaFidelidadeDAL._obter(BDados, CdContaFidelidade)
            ' With no matching row, the method returns Nothing and the reader is still closed in
            ' Finally.
            If Reader.Read() Then
                ContaFidelidadeBO = New ContaFidelidadeBO(BDados)
                With ContaFidelidadeBO
                    If Reader("Cd_ClienteFidelidade") IsNot DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Reader("Cd_ContaFidelidade") IsNot DBNull.Value Then
                        .CdContaFidelidade = Reader("Cd_ContaFidelidade")
                    Else
                        .CdContaFidelidade = 0
                    End If
                    If Reader("Cd_Veiculo") IsNot DBNull.Value Then
                        .CdVeiculo = Reader("Cd_Veiculo")
                    Else
                        .CdVeiculo = String.Empty
                    End If
                    If Reader("No_TipoContaFidelidade") IsNot DBNull.Value Then
                        .NoTipoContaFidelidade = Reader("No_TipoContaFidelidade")
                    Else
                        .NoTipoContaFidelidade = 0
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try
        Return ContaFidelidadeBO
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. Only items whose FoiAtualizado is True are written, so unchanged
    ''' items cost no database call.
    ''' </summary>
    Public Sub Salvar(ByRef ContaFidelidadeBO As List(Of ContaFidelidadeBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed so that the connection used
            ' for writing is opened inside the transaction scope below.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one, so this batch commits or rolls back independently of it.
            Using objTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ContaFidelidade As ContaFidelidadeBO In ContaFidelidadeBO
                    If ContaFidelidade.FoiAtualizado Then
                        ' Each item is re-pointed at this object's BDados before saving, even if
                        ' it was created with another one.
                        ContaFidelidade.DefinirBDados(BDados)
                        ContaFidelidade._salvar()
                    End If
                Next
                ' Reached only when every _salvar returned normally. If any item throws, Complete
                ' is skipped and disposing the scope rolls back the items already written in it.
                objTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the object whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ContaFidelidadeBO As ContaFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using objTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ContaFidelidadeBO.DefinirBDados(BDados)
                ContaFidelidadeBO._salvar()
                objTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    '''<exclude/>
    Public Function Novo() As ContaFidelidadeBO
        Try
            ' Checks the "Incluir" permission and returns an unsaved BO bound to BDados. The
            ' connection is closed again on return, so the BO is persisted later through Incluir
            ' or Salvar, which reopen it.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ContaFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    '''<exclude/>
    Public Function Incluir(ByRef ContaFidelidade As ContaFidelidadeBO) As Integer
        ' Runs without a TransactionScope, so the insert uses only the plain open connection; the
        ' integer returned is whatever _incluir returns.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ContaFidelidade.DefinirBDados(BDados)
            Return ContaFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    '''<exclude/>
    Public Sub Alterar(ByRef ContaFidelidade As ContaFidelidadeBO)
        ' Like Incluir, this runs outside any TransactionScope and needs only the "Alterar"
        ' permission.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ContaFidelidade.DefinirBDados(BDados)
            ContaFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list Salvar, every item is deleted, with no FoiAtualizado filter; all deletions
    ''' commit together or not at all.
    ''' </summary>
    Public Sub Excluir(ByRef ContaFidelidadeBO As List(Of ContaFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using objTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ContaFidelidade As ContaFidelidadeBO In ContaFidelidadeBO
                    ContaFidelidade.DefinirBDados(BDados)
                    ContaFidelidade._excluir()
                Next
                ' A failure on any item skips Complete, so none of the batch's deletions take
                ' effect.
                objTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single account in its own new transaction, with the same check, close and reopen
    ''' sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ContaFidelidadeBO As ContaFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If (Not _acessoPermitido("Excluir")) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using objTrans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ContaFidelidadeBO.DefinirBDados(BDados)
                ContaFidelidadeBO._excluir()
                objTrans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Needs an open connection, because the user is loaded through BDados before the operation
    ''' name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False
        Dim usuarioBO As UsuarioBO
        usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Each of the five recognised names returns True. For example, "Consultar" gives True,
        ' while a name such as "Imprimir " with a trailing space reaches Case Else and throws
        ' instead of returning False.
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Imprimir"
                Retorno = True
            Case Else
                ' Unknown operation names raise an error with a message rather than returning
                ' False, so callers never get a plain denial for them.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function

End Class
