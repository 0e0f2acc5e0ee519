' Serves as the business-layer entry point for reading and writing transport service records,
' pairing a data-access object built by FabricaDeDados with one BancoDeDados connection held for
' the instance. Public reads open the connection, pass a permission check, map each reader row
' into a ServicoTransporteBO and close the connection again; the Friend _consultar and _obter do
' the same mapping but leave opening and closing the connection to their caller. Salvar and
' Excluir check permission on a briefly opened connection, close it, then reopen it inside a new
' TransactionScope and complete the scope only after every item has run without throwing. Before
' acting, each BO is handed the shared connection through DefinirBDados.
Imports System.Transactions

Public Class ServicoTransporteBP

#Region " Propriedades "

    ''' <summary>
    ''' Shared by every method and handed to each BO before it saves, includes, alters or deletes;
    ''' stays Nothing if the constructor received a module outside its Select Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO


    ''' <summary>
    ''' Always throws, so an instance can only be built by naming a system module or by passing an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ServicoTransporteBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each of the ten listed modules maps to a BancoDeDados for that same module with an empty
    ''' second argument; any other value leaves _BDados Nothing, and the first public method then
    ''' fails at BDados.AbrirConexao.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PetCare
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PetCare, "")
            Case Comum.Enumerador.ModuloSistema.Estetica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estetica, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Sgq
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sgq, "")
            Case Comum.Enumerador.ModuloSistema.Funcionario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Funcionario, "")
            Case Comum.Enumerador.ModuloSistema.Escola
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Escola, "")
            Case Comum.Enumerador.ModuloSistema.Base
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Base, "")
            Case Comum.Enumerador.ModuloSistema.Ead
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ead, "")
            Case Comum.Enumerador.ModuloSistema.ValorSP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorSP, "")
            Case Comum.Enumerador.ModuloSistema.ConstrucaoB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ConstrucaoB, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados supplied by other code in the same assembly instead of creating one,
    ''' so both share the same connection object.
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

#End Region

#Region " Eventos "

    ''' <summary>
    ''' No method in this class raises this event.
    ''' </summary>
    Public Event AndamentoServicoTransporte(ByVal DsAndamento As String)

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' The zero and empty defaults go straight to the DAL, which decides how they filter. Returns
    ''' an empty list, never Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdServicoTransporte As Integer = 0, Optional ByVal DsServicoTransporte As String = "") As List(Of ServicoTransporteBO)
        Dim _IServicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL
        Dim _RSDados As Common.DbDataReader = Nothing
        Dim _ListaServicoTransporte As New List(Of ServicoTransporteBO)
        Try
            BDados.AbrirConexao()
            ' The check runs after AbrirConexao because _acessoPermitido loads the user through
            ' BDados.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _RSDados = _IServicoTransporteDAL._consultar(BDados, CdPessoaUsuaria, CdServicoTransporte, DsServicoTransporte)
            Do While _RSDados.Read
                Dim _ServicoTransporteBO As New ServicoTransporteBO(BDados)
                With _ServicoTransporteBO
                    ' Each column is tested for DBNull before conversion because CInt, CStr or
                    ' CBool on DBNull throws. Assigning Nothing gives the property type's default,
                    ' e.g. 0 for an Integer, so a NULL code reads the same as a stored 0.
                    If _RSDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_RSDados.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _RSDados.Item("Cd_ServicoTransporte") IsNot DBNull.Value Then
                        .CdServicoTransporte = CInt(_RSDados.Item("Cd_ServicoTransporte"))
                    Else
                        .CdServicoTransporte = Nothing
                    End If
                    ' NULL descriptions become String.Empty rather than Nothing, so callers can
                    ' use the text without a null check.
                    If _RSDados.Item("Ds_ServicoTransporte") IsNot DBNull.Value Then
                        .DsServicoTransporte = CStr(_RSDados.Item("Ds_ServicoTransporte"))
                    Else
                        .DsServicoTransporte = String.Empty
                    End If
                    ' If IcSincronizado is a Boolean, Nothing here makes a NULL flag read as
                    ' False.
                    If _RSDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_RSDados.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _RSDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_RSDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                _ListaServicoTransporte.Add(_ServicoTransporteBO)
            Loop
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Runs on success and on failure, so the connection opened above is released on every
            ' call, including when the permission check throws.
            BDados.FecharConexao()
            ' The reader stays Nothing if the permission check or the DAL call throws first, so it
            ' is closed only when it was obtained.
            If _RSDados IsNot Nothing Then
                _RSDados.Close()
            End If
        End Try
        Return _ListaServicoTransporte
    End Function

    ''' <summary>
    ''' The guard throws only when both codes are 0: (0, 5) and (3, 0) pass, (0, 0) throws. Returns
    ''' Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer) As ServicoTransporteBO
        If CdPessoaUsuaria = Nothing And CdServicoTransporte = Nothing Then
            Throw New Exception("Erro na consulta da ServicoTransporte, não foi informado o código para pesquisa")
        End If
        Dim _IServicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL
        Dim _RSDados As Common.DbDataReader
        Dim _ServicoTransporteBO As ServicoTransporteBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _RSDados = _IServicoTransporteDAL._obter(BDados, CdPessoaUsuaria, CdServicoTransporte)
            ' Only the first row is mapped; any further rows the DAL returns are ignored.
            If _RSDados.Read Then
                _ServicoTransporteBO = New ServicoTransporteBO(BDados)
                With _ServicoTransporteBO
                    If _RSDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_RSDados.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _RSDados.Item("Cd_ServicoTransporte") IsNot DBNull.Value Then
                        .CdServicoTransporte = CInt(_RSDados.Item("Cd_ServicoTransporte"))
                    Else
                        .CdServicoTransporte = Nothing
                    End If
                    If _RSDados.Item("Ds_ServicoTransporte") IsNot DBNull.Value Then
                        .DsServicoTransporte = CStr(_RSDados.Item("Ds_ServicoTransporte"))
                    Else
                        .DsServicoTransporte = String.Empty
                    End If
                    If _RSDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_RSDados.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _RSDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_RSDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
            If _RSDados IsNot Nothing Then
                _RSDados.Close()
            End If
        End Try
        Return _ServicoTransporteBO
    End Function

    ''' <summary>
    ''' Unlike Consultar, neither opens nor closes BDados, so the caller must already hold an open
    ''' connection, for example inside its own transaction; the permission check still runs and
    ''' needs that connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdServicoTransporte As Integer = 0, Optional ByVal DsServicoTransporte As String = "") As List(Of ServicoTransporteBO)
        Dim _IServicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL
        Dim _RSDados As Common.DbDataReader = Nothing
        Dim _ListaServicoTransporte As New List(Of ServicoTransporteBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _RSDados = _IServicoTransporteDAL._consultar(BDados, CdPessoaUsuaria, CdServicoTransporte, DsServicoTransporte)
            Do While _RSDados.Read
                Dim _ServicoTransporteBO As New ServicoTransporteBO(BDados)
                With _ServicoTransporteBO
                    If _RSDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_RSDados.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _RSDados.Item("Cd_ServicoTransporte") IsNot DBNull.Value Then
                        .CdServicoTransporte = CInt(_RSDados.Item("Cd_ServicoTransporte"))
                    Else
                        .CdServicoTransporte = Nothing
                    End If
                    If _RSDados.Item("Ds_ServicoTransporte") IsNot DBNull.Value Then
                        .DsServicoTransporte = CStr(_RSDados.Item("Ds_ServicoTransporte"))
                    Else
                        .DsServicoTransporte = String.Empty
                    End If
                    If _RSDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_RSDados.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _RSDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_RSDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                _ListaServicoTransporte.Add(_ServicoTransporteBO)
            Loop
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Only the reader is closed; the connection is left as the caller had it.
            If _RSDados IsNot Nothing Then
                _RSDados.Close()
            End If
        End Try
        Return _ListaServicoTransporte
    End Function

    ''' <summary>
    ''' Same rules as Obter, including the (0, 0) guard and the Nothing result, but the caller must
    ''' have opened BDados beforehand and closes it afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdServicoTransporte As Integer) As ServicoTransporteBO
        If CdPessoaUsuaria = Nothing And CdServicoTransporte = Nothing Then
            Throw New Exception("Erro na consulta da ServicoTransporte, não foi informado o código para pesquisa")
        End If
        Dim _IServicoTransporteDAL As IServicoTransporteDAL = FabricaDeDados.FabricarServicoTransporteDAL
        Dim _RSDados As Common.DbDataReader
        Dim _ServicoTransporteBO As ServicoTransporteBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _RSDados = _IServicoTransporteDAL._obter(BDados, CdPessoaUsuaria, CdServicoTransporte)
            If _RSDados.Read Then
                _ServicoTransporteBO = New ServicoTransporteBO(BDados)
                With _ServicoTransporteBO
                    If _RSDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(_RSDados.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _RSDados.Item("Cd_ServicoTransporte") IsNot DBNull.Value Then
                        .CdServicoTransporte = CInt(_RSDados.Item("Cd_ServicoTransporte"))
                    Else
                        .CdServicoTransporte = Nothing
                    End If
                    If _RSDados.Item("Ds_ServicoTransporte") IsNot DBNull.Value Then
                        .DsServicoTransporte = CStr(_RSDados.Item("Ds_ServicoTransporte"))
                    Else
                        .DsServicoTransporte = String.Empty
                    End If
                    If _RSDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(_RSDados.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _RSDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(_RSDados.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If
        Catch excecao As Exception
            Throw excecao
        Finally
            If _RSDados IsNot Nothing Then
                _RSDados.Close()
            End If
        End Try
        Return _ServicoTransporteBO
    End Function

    ''' <summary>
    ''' Saves the whole list as one unit: items whose FoiAtualizado is False are skipped, and an
    ''' empty list just completes an empty transaction. If any _salvar throws, Complete is never
    ''' reached, the scope is disposed uncompleted and rolls back, and the exception is rethrown.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoTransporteBO As List(Of ServicoTransporteBO))
        Try
            BDados.AbrirConexao()
            ' The permission check uses its own short-lived connection, closed again before the
            ' transaction starts, so the user lookup runs outside the transaction scope.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has an
            ' ambient one, so this save commits or rolls back on its own.
            Using _transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the Using block, so it is opened while the new
                ' scope is the ambient transaction.
                BDados.AbrirConexao()
                For Each _item As ServicoTransporteBO In ServicoTransporteBO
                    If _item.FoiAtualizado = True Then
                        ' Each item is bound to this instance's connection just before saving,
                        ' replacing whatever BancoDeDados it carried from Novo or a query.
                        _item.DefinirBDados(BDados)
                        _item._salvar()
                    End If
                Next
                ' Reached only after every updated item saved without throwing; until then nothing
                ' is committed.
                _transacao.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            ' Runs after the Using block has disposed the scope, whether it completed or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, FoiAtualizado is not checked, so the item is saved unconditionally
    ''' inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ServicoTransporteBO As ServicoTransporteBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using _transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ServicoTransporteBO.DefinirBDados(BDados)
                ServicoTransporteBO._salvar()
                _transacao.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is open only for the permission check and is closed in Finally before the
    ''' caller gets the BO, so the new object must later go through Salvar, Incluir or Alterar,
    ''' which rebind and reopen the connection.
    ''' </summary>
    Public Function Novo() As ServicoTransporteBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ServicoTransporteBO(BDados)
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever _incluir returns. Runs on the open connection without a TransactionScope,
    ''' unlike Salvar and Excluir.
    ''' </summary>
    Public Function Incluir(ByRef ServicoTransporte As ServicoTransporteBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ServicoTransporte.DefinirBDados(BDados)
            Return ServicoTransporte._incluir()
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Binds the BO to this instance's connection and calls _alterar with no TransactionScope; the
    ''' connection is closed in Finally whether it succeeds or throws.
    ''' </summary>
    Public Sub Alterar(ByRef ServicoTransporte As ServicoTransporteBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ServicoTransporte.DefinirBDados(BDados)
            ServicoTransporte._alterar()
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list with no flag filter, all within one new transaction: if any
    ''' _excluir throws, the remaining items are not attempted and the scope rolls back.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoTransporteBO As List(Of ServicoTransporteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each item gets this instance's connection before _excluir, so all deletions run
                ' on the connection opened inside the scope.
                For Each _ServicoTransporteBO As ServicoTransporteBO In ServicoTransporteBO
                    _ServicoTransporteBO.DefinirBDados(BDados)
                    _ServicoTransporteBO._excluir()
                Next
                _transacao.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list overload: the same permission check on a separate connection,
    ''' then one deletion in its own RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ServicoTransporteBO As ServicoTransporteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ServicoTransporteBO.DefinirBDados(BDados)
                ServicoTransporteBO._excluir()
                _transacao.Complete()
            End Using
        Catch excecao As Exception
            Throw excecao
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with the current connection, so BDados must be
    ''' usable when this is called. Each of the five names Consultar, Incluir, Alterar, Excluir and
    ''' Imprimir returns True; any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _retorno As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            Case Else
                ' The message joins the method name with a note to contact technical support, e.g.
                ' "Apagar procure o suporte técnico" for an unknown name Apagar.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _retorno
    End Function

#End Region

End Class
