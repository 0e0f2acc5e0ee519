' Business rules for MenuTWC records. A BancoDeDados chosen by system module, plus a user, is
' bound at construction. Each public method checks permission through _acessoPermitido on that
' shared connection. Reads go through the DAL built by FabricaDeDados, and each reader row is
' mapped into a MenuTWCBO with fixed defaults for null columns. Writes are delegated to the
' MenuTWCBO objects, each first given this BancoDeDados through DefinirBDados. Salvar and Excluir
' close the connection after the permission check and reopen it inside a RequiresNew
' TransactionScope, so all writes in one call commit or roll back together.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Controlador
Imports System.Transactions

''' <summary>
''' Classe de regra de negocio para o objeto de transferencia MenuTWC
''' </summary>
Public Class MenuTWCBP
    ''' <summary>
    ''' Connection holder shared by every method and handed to each MenuTWCBO built or written here;
    ''' it stays Nothing when the constructor receives a module not listed in its Select Case.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Always throws, so an instance can only exist through a constructor that supplies a module or
    ''' an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MenuTWCBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each case builds a BancoDeDados for that same module with an empty second argument; a module
    ''' outside these ten cases leaves _BDados Nothing, and the first BDados.AbrirConexao call then
    ''' fails with a NullReferenceException.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.CargaMaq
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CargaMaq, "")
            Case Enumerador.ModuloSistema.ControleCabotagem
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleCabotagem, "")
            Case Enumerador.ModuloSistema.ControleFrete
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleFrete, "")
            Case Enumerador.ModuloSistema.ControleLoja
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleLoja, "")
            Case Enumerador.ModuloSistema.ControleVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleVenda, "")
            Case Enumerador.ModuloSistema.PAE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAE, "")
            Case Enumerador.ModuloSistema.EtiquetasCE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EtiquetasCE, "")
            Case Enumerador.ModuloSistema.ControleBoleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleBoleto, "")
            Case Enumerador.ModuloSistema.ControleCTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleCTe, "")
            Case Enumerador.ModuloSistema.ControleNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleNFe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned elsewhere, which lets the Friend _consultar and _obter run on a
    ''' connection the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As Comum.BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados() As Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoMenuTWC(ByVal DsAndamento As String)

#Region "MÉTODOS PÚBLICOS"

   
    ''' <summary>
    ''' The defaults 0, 0 and -1 are passed unchanged to DAO._consultar, which decides how they
    ''' filter. The result is an empty list, not Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional CdMenuTWC As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional IcAtivo As Integer = -1) As List(Of MenuTWCBO)
        Dim DAO As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim listaMenuTWC As New List(Of MenuTWCBO)()
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' The reader is read in full before Finally closes the connection and then the reader.
            rst = DAO._consultar(BDados, CdMenuTWC, CdPessoaUsuaria, IcAtivo)
            While rst.Read
                Dim menuTWCBO As New MenuTWCBO(BDados)
                With menuTWCBO
                   ' Each null column becomes Nothing, which gives the property type's default
                   ' value. The text column becomes String.Empty and the checksum becomes 0.
                   If rst("Cd_MenuTWC") IsNot DBNull.Value then
                       .CdMenuTWC = CInt(rst("Cd_MenuTWC"))
                   Else
                        .CdMenuTWC = Nothing
                   End If
                   If rst("Cd_PessoaUsuaria") IsNot DBNull.Value then
                       .CdPessoaUsuaria = CInt(rst("Cd_PessoaUsuaria"))
                   Else
                        .CdPessoaUsuaria = Nothing
                   End If
                   If rst("Ds_CamposMenuTWC") IsNot DBNull.Value then
                       .DsCamposMenuTWC = CStr(rst("Ds_CamposMenuTWC"))
                   Else
                        .DsCamposMenuTWC = String.Empty
                   End If
                   If rst("Ic_Ativo") IsNot DBNull.Value then
                       ' CBool turns the stored flag into a Boolean, for example 1 into True and 0
                       ' into False.
                       .IcAtivo = CBool(rst("Ic_Ativo"))
                   Else
                        .IcAtivo = Nothing
                   End If
                   If rst("Ic_Sincronizado") IsNot DBNull.Value then
                       .IcSincronizado = CBool(rst("Ic_Sincronizado"))
                   Else
                        .IcSincronizado = Nothing
                   End If
                   If rst("No_CheckSum") IsNot DBNull.Value then
                       .NoCheckSum = CInt(rst("No_CheckSum"))
                   Else
                        .NoCheckSum = 0
                   End If
                End With
                ' A new MenuTWCBO is built per row, each bound to the same BDados.
                listaMenuTWC.Add(menuTWCBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. rst is still Nothing when the failure happened
            ' before the DAL call, hence the check before Close.
            BDados.FecharConexao()
            If Not rst Is Nothing Then
               rst.Close()
            End If
        End Try
        Return listaMenuTWC
    End Function

    ''' <summary>
    ''' Throws only when both keys are 0, since Nothing compares as 0 for Integer. For example,
    ''' Obter(0, 15) reaches the DAL and Obter(0, 0) throws before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) As MenuTWCBO
        If CdMenuTWC = Nothing And CdPessoaUsuaria = Nothing Then
           Throw New Exception("Erro na consulta da MenuTWC, não foi informado o código para pesquisa")
        End If
        Dim DAO As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim menuTWCBO As MenuTWCBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DAO._obter(BDados, CdMenuTWC, CdPessoaUsuaria)
            ' Only the first row is mapped; when the reader has no rows the method returns
            ' Nothing.
            If rst.Read() Then
                menuTWCBO = New MenuTWCBO(BDados)
                With menuTWCBO
                    If rst("Cd_MenuTWC") IsNot DBNull.Value Then
                       .CdMenuTWC = CInt(rst("Cd_MenuTWC"))
                    Else
                       .CdMenuTWC = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                       .CdPessoaUsuaria = CInt(rst("Cd_PessoaUsuaria"))
                    Else
                       .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Ds_CamposMenuTWC") IsNot DBNull.Value Then
                       .DsCamposMenuTWC = CStr(rst("Ds_CamposMenuTWC"))
                    Else
                       .DsCamposMenuTWC = String.Empty
                    End If
                    If rst("Ic_Ativo") IsNot DBNull.Value Then
                       .IcAtivo = CBool(rst("Ic_Ativo"))
                    Else
                       .IcAtivo = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                       .IcSincronizado = CBool(rst("Ic_Sincronizado"))
                    Else
                       .IcSincronizado = Nothing
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                       .NoCheckSum = CInt(rst("No_CheckSum"))
                    Else
                       .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            ' Finally still closes the connection and reader before the exception leaves the
            ' method.
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not rst is nothing Then
               rst.Close()
            End If
        End Try
        Return menuTWCBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados: the caller must have the
    ''' connection open and remains responsible for closing it. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdMenuTWC As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional IcAtivo As Integer = -1) As List(Of MenuTWCBO)
        Dim DAO As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim listaMenuTWC As New List(Of MenuTWCBO)()
        Try
            ' _acessoPermitido reads the user through BDados, so this also depends on the caller's
            ' open connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DAO._consultar(BDados, CdMenuTWC, CdPessoaUsuaria, IcAtivo)
            While rst.Read
                Dim menuTWCBO As New MenuTWCBO(BDados)
                With menuTWCBO
                   If rst("Cd_MenuTWC") IsNot DBNull.Value then
                       .CdMenuTWC = CInt(rst("Cd_MenuTWC"))
                   Else
                        .CdMenuTWC = Nothing
                   End If
                   If rst("Cd_PessoaUsuaria") IsNot DBNull.Value then
                       .CdPessoaUsuaria = CInt(rst("Cd_PessoaUsuaria"))
                   Else
                        .CdPessoaUsuaria = Nothing
                   End If
                   If rst("Ds_CamposMenuTWC") IsNot DBNull.Value then
                       .DsCamposMenuTWC = CStr(rst("Ds_CamposMenuTWC"))
                   Else
                        .DsCamposMenuTWC = String.Empty
                   End If
                   If rst("Ic_Ativo") IsNot DBNull.Value then
                       .IcAtivo = CBool(rst("Ic_Ativo"))
                   Else
                        .IcAtivo = Nothing
                   End If
                   If rst("Ic_Sincronizado") IsNot DBNull.Value then
                       .IcSincronizado = CBool(rst("Ic_Sincronizado"))
                   Else
                        .IcSincronizado = Nothing
                   End If
                   If rst("No_CheckSum") IsNot DBNull.Value then
                       .NoCheckSum = CInt(rst("No_CheckSum"))
                   Else
                        .NoCheckSum = 0
                   End If
                End With
                listaMenuTWC.Add(menuTWCBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not rst Is Nothing Then
               rst.Close()
            End If
        End Try
        Return listaMenuTWC
    End Function

    ''' <summary>
    ''' Same key check and mapping as Obter, without connection handling, for use on a connection
    ''' the caller already holds open.
    ''' </summary>
    Friend Function _obter(ByRef CdMenuTWC As Integer, ByRef CdPessoaUsuaria As Integer) As MenuTWCBO
        If CdMenuTWC = Nothing And CdPessoaUsuaria = Nothing Then
           Throw New Exception("Erro na consulta da MenuTWC, não foi informado o código para pesquisa")
        End If
        Dim DAO As IMenuTWCDAL = FabricaDeDados.FabricarMenuTWCDAL()
        Dim rst As Common.DbDataReader = Nothing
        Dim menuTWCBO As MenuTWCBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            rst = DAO._obter(BDados, CdMenuTWC, CdPessoaUsuaria)
            ' Returns Nothing if no row is found, so callers must test the result before use.
            If rst.Read() Then
                menuTWCBO = New MenuTWCBO(BDados)
                With menuTWCBO
                    If rst("Cd_MenuTWC") IsNot DBNull.Value Then
                       .CdMenuTWC = CInt(rst("Cd_MenuTWC"))
                    Else
                       .CdMenuTWC = Nothing
                    End If
                    If rst("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                       .CdPessoaUsuaria = CInt(rst("Cd_PessoaUsuaria"))
                    Else
                       .CdPessoaUsuaria = Nothing
                    End If
                    If rst("Ds_CamposMenuTWC") IsNot DBNull.Value Then
                       .DsCamposMenuTWC = CStr(rst("Ds_CamposMenuTWC"))
                    Else
                       .DsCamposMenuTWC = String.Empty
                    End If
                    If rst("Ic_Ativo") IsNot DBNull.Value Then
                       .IcAtivo = CBool(rst("Ic_Ativo"))
                    Else
                       .IcAtivo = Nothing
                    End If
                    If rst("Ic_Sincronizado") IsNot DBNull.Value Then
                       .IcSincronizado = CBool(rst("Ic_Sincronizado"))
                    Else
                       .IcSincronizado = Nothing
                    End If
                    If rst("No_CheckSum") IsNot DBNull.Value Then
                       .NoCheckSum = CInt(rst("No_CheckSum"))
                    Else
                       .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not rst is nothing Then
               rst.Close()
            End If
        End Try
        Return menuTWCBO
    End Function

    ''' <summary>
    ''' All-or-nothing save of a list. Items whose FoiAtualizado is False are skipped without
    ''' touching the database. If any _salvar throws, Complete is never reached and disposing the
    ''' scope rolls back every write already made in the loop.
    ''' </summary>
    Public Sub Salvar(ByRef MenuTWCBO As List(Of MenuTWCBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed before the scope is created, so the reopen inside it takes place under the
            ' new transaction rather than outside it.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller is already inside
            ' an ambient one, so this save commits or rolls back independently of it.
            Using ts As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each mTWC In MenuTWCBO
                    If mTWC.FoiAtualizado Then
                        ' Each item is bound to this BancoDeDados before its own _salvar writes
                        ' through it.
                        mTWC.DefinirBDados(BDados)
                        mTWC._salvar()
                    End If
                Next
                ' Marks the transaction for commit; the commit itself happens when End Using
                ' disposes the scope.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has ended, so the connection closes whether the scope
            ' committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list Salvar. It calls _salvar without looking at FoiAtualizado,
    ''' still inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef MenuTWCBO As MenuTWCBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using ts As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MenuTWCBO.DefinirBDados(BDados)
                MenuTWCBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The object is built while the connection is open, but Finally closes the connection before
    ''' the caller receives it. It is returned bound to a closed BancoDeDados.
    ''' </summary>
    Public Function Novo() As MenuTWCBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New MenuTWCBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    
    ''' <summary>
    ''' Unlike Salvar, no TransactionScope is opened here. The insert runs on the plain connection,
    ''' and the Integer returned is whatever MenuTWC._incluir yields.
    ''' </summary>
    Public Function Incluir(ByRef MenuTWC As MenuTWCBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            MenuTWC.DefinirBDados(BDados)
            Return MenuTWC._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object directly on the open connection, with no TransactionScope and no
    ''' FoiAtualizado check.
    ''' </summary>
    Public Sub Alterar(ByRef MenuTWC As MenuTWCBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            MenuTWC.DefinirBDados(BDados)
            MenuTWC._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, whatever its FoiAtualizado value, inside one RequiresNew
    ''' transaction. A failure on any item rolls back the deletions already made.
    ''' </summary>
    Public Sub Excluir(ByRef MenuTWCBO As List(Of MenuTWCBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' The connection is reopened inside the scope, after the close following the
            ' permission check, so each _excluir runs in this transaction.
            Using ts As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each menuTWC In MenuTWCBO
                    menuTWC.DefinirBDados(BDados)
                    menuTWC._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item deletion in its own RequiresNew transaction; connection handling is the same as
    ''' in the list form.
    ''' </summary>
    Public Sub Excluir(ByRef MenuTWCBO As MenuTWCBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using ts As New TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                MenuTWCBO.DefinirBDados(BDados)
                MenuTWCBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "PRIVADO"

    ''' <summary>
    ''' Loads the UsuarioBO through Contexto._obterUsuario on BDados, so the connection must already
    ''' be open when this runs. Each of the five listed method names yields True. Any other name
    ''' throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim rtn As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar" : rtn = True
            Case "Incluir" : rtn = True
            Case "Alterar" : rtn = True
            Case "Excluir" : rtn = True
            Case "Imprimir" : rtn = True
            ' The method name and the support hint are joined before formatting; for example,
            ' dsMetodo "Teste" produces "O usuário não tem permissão para modulo  : Teste procure
            ' o suporte técnico".
            Case Else : Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return rtn
    End Function

#End Region

End Class
