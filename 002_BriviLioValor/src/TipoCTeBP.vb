' Coordinates TipoCTe records between callers and the data layer. Reads go through an ITipoCTeDAL
' from FabricaDeDados, and each returned row becomes a TipoCTeBO. Writes are delegated to each
' object's own _salvar, _incluir, _alterar or _excluir after it is given this class's
' BancoDeDados. Each public method opens the shared connection, calls _acessoPermitido, does its
' work and closes the connection in a Finally block. The Friend _consultar and _obter variants
' neither open nor close it, so their caller must already hold it open. Batch saves and deletes
' reopen the connection inside a new TransactionScope, so their writes commit together or not at
' all.
Imports System.Transactions
Public Class TipoCTeBP
    ''' <summary>
    ''' Shared by every method and handed to each TipoCTeBO built or saved here. A module value
    ''' outside the constructor's listed cases leaves it Nothing, so the first AbrirConexao call
    ''' would fail.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public Event AndamentoTipoCTe(ByVal DsAndamento As String)
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Always throws, so an instance can only be made with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCTeBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module maps to a BancoDeDados for that same module, always with an empty second
    ''' argument. Both ByRef parameters are only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, _
                    ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Is = Comum.Enumerador.ModuloSistema.SAF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAF, "")
            Case Is = Comum.Enumerador.ModuloSistema.ERP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ERP, "")
            Case Is = Comum.Enumerador.ModuloSistema.SCI
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SCI, "")
            Case Is = Comum.Enumerador.ModuloSistema.AGR
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AGR, "")
            Case Is = Comum.Enumerador.ModuloSistema.FIS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FIS, "")
            Case Is = Comum.Enumerador.ModuloSistema.CPG
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CPG, "")
            Case Is = Comum.Enumerador.ModuloSistema.DFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFE, "")
            Case Is = Comum.Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Is = Comum.Enumerador.ModuloSistema.MDFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
            Case Is = Comum.Enumerador.ModuloSistema.BPE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPE, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados instead of creating one. This
    ''' matches the Friend _consultar and _obter methods, which expect the connection to be managed
    ''' by their caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, _
                   ByRef UsuarioVO As Comum.UsuarioVO)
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
    ''' All five filter values are passed unchanged to the data layer, so how a 0 or empty string
    ''' narrows the search is decided there. When the reader yields no rows, the result is an empty
    ''' list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
            Optional ByVal CdTipoCTe As Integer = 0, _
           Optional ByVal DsTipoCte As String = "", _
                Optional ByVal NoModelo As Integer = 0, _
           Optional ByVal NoSerie As Integer = 0) As List(Of TipoCTeBO)
        Dim oDaTipoCTe As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
        Dim dbResult As Data.Common.DbDataReader = Nothing
        Dim oTipoCTeBO As TipoCTeBO
        Dim lstTipoCTeBO As New List(Of TipoCTeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the logged-in user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbResult = oDaTipoCTe._consultar(BDados, CdPessoaUsuaria, CdTipoCTe, DsTipoCte, NoModelo, NoSerie)
            ' Each row becomes a fresh TipoCTeBO bound to BDados. Every column read below falls
            ' back to 0, String.Empty or False when it is DBNull, so the object never receives
            ' DBNull.
            Do While dbResult.Read
                oTipoCTeBO = New TipoCTeBO(BDados)
                With oTipoCTeBO


            If Not dbResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dbResult.Item("Cd_PessoaUsuaria")
            Else
            .CdPessoaUsuaria =0
            End If

            If Not dbResult.Item("Cd_TipoCTe") Is DBNull.Value Then
            .CdTipoCTe = dbResult.Item("Cd_TipoCTe")
            Else
            .CdTipoCTe =0
            End If

            If Not dbResult.Item("Ds_TipoCte") Is DBNull.Value Then
            .DsTipoCte = dbResult.Item("Ds_TipoCte")
            Else
            .DsTipoCte =String.Empty
            End If

            If Not dbResult.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = dbResult.Item("Ic_Sincronizado")
            Else
            .IcSincronizado =False
            End If

            If Not dbResult.Item("No_Modelo") Is DBNull.Value Then
            .NoModelo = dbResult.Item("No_Modelo")
            Else
            .NoModelo =0
            End If

            If Not dbResult.Item("No_Serie") Is DBNull.Value Then
            .NoSerie = dbResult.Item("No_Serie")
            Else
            .NoSerie =0
            End If

            ' Example: a row with No_CheckSum NULL and No_Serie 3 yields NoCheckSum 0 and NoSerie
            ' 3.
            If Not dbResult.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dbResult.Item("No_CheckSum")
            Else
            .NoCheckSum = 0
            End If

        End With
                lstTipoCTeBO.Add(oTipoCTeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, closing the connection first and then the
            ' reader if one was obtained.
            BDados.FecharConexao()
            If Not dbResult Is Nothing Then dbResult.Close()
        End Try
        ' Example: three rows returned by the data layer give a list of three objects in reader
        ' order.
        Return lstTipoCTeBO
    End Function
     ''' <summary>
     ''' Rejects the call only when both codes are 0. Because the test uses And, one non-zero code
     ''' is enough: (0, 5) proceeds and (0, 0) throws before any connection is opened.
     ''' </summary>
     Public Function Obter(ByRef CdPessoaUsuaria As Integer, _
               ByRef CdTipoCTe As Integer) As TipoCTeBO
        If CdPessoaUsuaria = 0 And _
            CdTipoCTe = 0 Then
            Throw New Exception("Erro na consulta da TipoCTe, não foi informado o código para pesquisa")
        End If
        Dim oDaTipoCTe As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
        Dim dbResult As Data.Common.DbDataReader
        Dim oTipoCTeBO As TipoCTeBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbResult = oDaTipoCTe._obter(BDados, CdPessoaUsuaria, CdTipoCTe)
            ' Only the first row is read, even if the data layer returns several. With no row,
            ' oTipoCTeBO stays Nothing.
            If dbResult.Read Then
                oTipoCTeBO = New TipoCTeBO(BDados)
                With oTipoCTeBO


            If Not dbResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dbResult.Item("Cd_PessoaUsuaria")
            Else
            .CdPessoaUsuaria =0
            End If

            If Not dbResult.Item("Cd_TipoCTe") Is DBNull.Value Then
            .CdTipoCTe = dbResult.Item("Cd_TipoCTe")
            Else
            .CdTipoCTe =0
            End If

            If Not dbResult.Item("Ds_TipoCte") Is DBNull.Value Then
            .DsTipoCte = dbResult.Item("Ds_TipoCte")
            Else
            .DsTipoCte =String.Empty
            End If

            If Not dbResult.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = dbResult.Item("Ic_Sincronizado")
            Else
            .IcSincronizado =False
            End If

            If Not dbResult.Item("No_Modelo") Is DBNull.Value Then
            .NoModelo = dbResult.Item("No_Modelo")
            Else
            .NoModelo =0
            End If

            If Not dbResult.Item("No_Serie") Is DBNull.Value Then
            .NoSerie = dbResult.Item("No_Serie")
            Else
            .NoSerie =0
            End If

            If Not dbResult.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dbResult.Item("No_CheckSum")
            Else
            .NoCheckSum = 0
            End If

        End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dbResult Is Nothing Then dbResult.Close()
        End Try
        ' Callers must handle Nothing here when no matching record exists.
        Return oTipoCTeBO
    End Function
 
    ''' <summary>
    ''' Same row-to-object mapping as Consultar, but without AbrirConexao or FecharConexao. The
    ''' caller must already have BDados open, and the connection is still open when this returns.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
            Optional ByVal CdTipoCTe As Integer = 0, _
           Optional ByVal DsTipoCte As String = "", _
                Optional ByVal NoModelo As Integer = 0, _
           Optional ByVal NoSerie As Integer = 0) As List(Of TipoCTeBO)
        Dim oDaTipoCTe As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
        Dim dbResult As Data.Common.DbDataReader = Nothing
        Dim oTipoCTeBO As TipoCTeBO
        Dim lstTipoCTeBO As New List(Of TipoCTeBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbResult = oDaTipoCTe._consultar(BDados, CdPessoaUsuaria, CdTipoCTe, DsTipoCte, NoModelo, NoSerie)
            Do While dbResult.Read
                oTipoCTeBO = New TipoCTeBO(BDados)
                With oTipoCTeBO


            If Not dbResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dbResult.Item("Cd_PessoaUsuaria")
            Else
            .CdPessoaUsuaria =0
            End If

            If Not dbResult.Item("Cd_TipoCTe") Is DBNull.Value Then
            .CdTipoCTe = dbResult.Item("Cd_TipoCTe")
            Else
            .CdTipoCTe =0
            End If

            If Not dbResult.Item("Ds_TipoCte") Is DBNull.Value Then
            .DsTipoCte = dbResult.Item("Ds_TipoCte")
            Else
            .DsTipoCte =String.Empty
            End If

            If Not dbResult.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = dbResult.Item("Ic_Sincronizado")
            Else
            .IcSincronizado =False
            End If

            If Not dbResult.Item("No_Modelo") Is DBNull.Value Then
            .NoModelo = dbResult.Item("No_Modelo")
            Else
            .NoModelo =0
            End If

            If Not dbResult.Item("No_Serie") Is DBNull.Value Then
            .NoSerie = dbResult.Item("No_Serie")
            Else
            .NoSerie =0
            End If

            If Not dbResult.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dbResult.Item("No_CheckSum")
            Else
            .NoCheckSum = 0
            End If

        End With
                lstTipoCTeBO.Add(oTipoCTeBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, leaving the caller's connection open for further work.
            If Not dbResult Is Nothing Then dbResult.Close()
        End Try
        Return lstTipoCTeBO
    End Function
    ''' <summary>
    ''' Same validation and single-row mapping as Obter. The connection state is left entirely to
    ''' the caller, as in _consultar.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, _
                ByRef CdTipoCTe As Integer) As TipoCTeBO
        If CdPessoaUsuaria = 0 And _
            CdTipoCTe = 0 Then
            Throw New Exception("Erro na consulta da TipoCTe, não foi informado o código para pesquisa")
        End If
        Dim oDaTipoCTe As ITipoCTeDAL = FabricaDeDados.FabricarTipoCTeDAL()
        Dim dbResult As Data.Common.DbDataReader
        Dim oTipoCTeBO As TipoCTeBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbResult = oDaTipoCTe._obter(BDados, CdPessoaUsuaria, CdTipoCTe)
            If dbResult.Read Then
                oTipoCTeBO = New TipoCTeBO(BDados)
                With oTipoCTeBO


            If Not dbResult.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dbResult.Item("Cd_PessoaUsuaria")
            Else
            .CdPessoaUsuaria =0
            End If

            If Not dbResult.Item("Cd_TipoCTe") Is DBNull.Value Then
            .CdTipoCTe = dbResult.Item("Cd_TipoCTe")
            Else
            .CdTipoCTe =0
            End If

            If Not dbResult.Item("Ds_TipoCte") Is DBNull.Value Then
            .DsTipoCte = dbResult.Item("Ds_TipoCte")
            Else
            .DsTipoCte =String.Empty
            End If

            If Not dbResult.Item("Ic_Sincronizado") Is DBNull.Value Then
            .IcSincronizado = dbResult.Item("Ic_Sincronizado")
            Else
            .IcSincronizado =False
            End If

            If Not dbResult.Item("No_Modelo") Is DBNull.Value Then
            .NoModelo = dbResult.Item("No_Modelo")
            Else
            .NoModelo =0
            End If

            If Not dbResult.Item("No_Serie") Is DBNull.Value Then
            .NoSerie = dbResult.Item("No_Serie")
            Else
            .NoSerie =0
            End If

            If Not dbResult.Item("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dbResult.Item("No_CheckSum")
            Else
            .NoCheckSum = 0
            End If

        End With
            End If
        Catch ex As Exception
            Throw ex
        Finally

            ' The connection is deliberately left open, and the Finally block closes only the
            ' reader.
            If Not dbResult Is Nothing Then dbResult.Close()
        End Try
        Return oTipoCTeBO
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, each bound to BDados before _salvar.
    ''' RequiresNew keeps this work separate from any ambient transaction the caller has open.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCTeBO As List(Of TipoCTeBO))
        Try


            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection is closed after the permission check and reopened inside the scope,
            ' so the connection used for the writes is opened within the transaction.
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oTipoCTeBO As TipoCTeBO In TipoCTeBO
                    If oTipoCTeBO.FoiAtualizado() = True Then
                        oTipoCTeBO.DefinirBDados(BDados)
                        oTipoCTeBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. If any item throws, Complete is skipped
                ' and disposing the scope rolls back all items saved so far.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, so the connection is closed
            ' whether the transaction committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves without checking FoiAtualizado, inside its own
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCTeBO As TipoCTeBO)
        Try


            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoCTeBO.DefinirBDados(BDados)
                TipoCTeBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to check permission. The returned object is bound to BDados, but
    ''' the Finally block closes the connection once the return value has been computed.
    ''' </summary>
    Public Function Novo() As TipoCTeBO
        Try
                BDados.AbrirConexao()
                If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
                 Return New TipoCTeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever _incluir returns. No TransactionScope is used, so the insert runs on the
    ''' plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef TipoCTe As TipoCTeBO) As Integer
        Try
                BDados.AbrirConexao()
                If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
                TipoCTe.DefinirBDados(BDados)
                 Return TipoCTe._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, runs without a TransactionScope, and the connection is closed in the Finally
    ''' block even if _alterar throws.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCTe As TipoCTeBO)
        Try
             
                BDados.AbrirConexao()
                If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
                TipoCTe.DefinirBDados(BDados)
                 TipoCTe._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
''' <summary>
''' Every item in the list is deleted, with no FoiAtualizado filter, inside one RequiresNew scope. A
''' failure on any item skips Complete and rolls back the earlier deletions.
''' </summary>
Public Sub Excluir(ByRef TipoCTeBO As List(Of TipoCTeBO), Optional ByVal IcSincronizando As Boolean = False)
Try

            BDados.AbrirConexao()
        If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
        Me.BDados.FecharConexao()
        ' The permission check used a separate connection, which was closed on the line above. The
        ' connection is reopened here so the deletions run within this scope.
        Using scope As New TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oTipoCTeBO As TipoCTeBO In TipoCTeBO
                    oTipoCTeBO.DefinirBDados(BDados)
                        oTipoCTeBO._excluir()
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
''' Single-object delete with the same close, scope, reopen and Complete sequence as the list
''' overload.
''' </summary>
Public Sub Excluir(ByRef TipoCTeBO As TipoCTeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoCTeBO.DefinirBDados(BDados)
                TipoCTeBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for the five operation names listed below and throws for any other name, so it
    ''' never returns False. The callers' If Not checks therefore only guard against a change to
    ''' this method.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim usuariologado As UsuarioBO
        ' Runs on every call using BDados, which each public caller opens beforehand. The returned
        ' user is not consulted by the Select below.
        usuariologado = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case Is = "Consultar"
                acessoPermitido = True
            Case Is = "Incluir"
                acessoPermitido = True
            Case Is = "Alterar"
                acessoPermitido = True
            Case Is = "Excluir"
                acessoPermitido = True
            Case Is = "Imprimir"
                acessoPermitido = True
            Case Else
                ' Example: "Imprimir" returns True, while "Listar" throws with a message naming
                ' "Listar".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function

 
End Class
