' Business layer for tank gauge model records: it checks the user's access, opens the shared
' BancoDeDados connection, and then does one of two things. It either asks a DAL built by
' FabricaDeDados for a data reader, or hands each ModeloMedidorDeTanqueBO the connection so it can
' persist itself, closing the connection afterwards. Every public method follows the same order:
' open the connection, call _acessoPermitido with the operation name, do the work, and close in a
' Finally block. Saving and deleting reopen the connection inside a new TransactionScope, so a
' batch commits only when every item succeeds. The Friend methods _consultar and _obter neither
' open nor close the connection, so their caller must already have it open.
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Holds one BancoDeDados and one user for its whole life, and every method works on that same
''' pair.
''' </summary>
Public Class ModeloMedidorDeTanqueBP
#Region "Contrutores"
    ''' <summary>
    ''' This form always throws ContrutorBPSemModuloException, so an instance can only come from a
    ''' constructor that fixes the data source.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ModeloMedidorDeTanqueBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument. A module value not
    ''' listed in the Select leaves _BDados as Nothing, and the first method call then fails on
    ''' BDados.AbrirConexao.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.VALORSERVER
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALORSERVER, "")
            Case Enumerador.ModuloSistema.VALORMOBILE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALORMOBILE, "")
            Case Enumerador.ModuloSistema.VALOR_PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_PDV, "")
            Case Enumerador.ModuloSistema.VALOR_RETAGUARDA_DESKTOP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_RETAGUARDA_DESKTOP, "")
            Case Enumerador.ModuloSistema.VALOR_DFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_DFE, "")
            Case Enumerador.ModuloSistema.VALOR_CTE_SERVER
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VALOR_CTE_SERVER, "")
            Case Enumerador.ModuloSistema.ORDEMDESERVICO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ORDEMDESERVICO, "")
            Case Enumerador.ModuloSistema.TAXAMENSAL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TAXAMENSAL, "")
            Case Enumerador.ModuloSistema.EMISSAO_DFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EMISSAO_DFE, "")
            Case Enumerador.ModuloSistema.PORTAL_WEB_CLIENTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PORTAL_WEB_CLIENTE, "")
            Case Enumerador.ModuloSistema.PORTAL_ADMIN
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PORTAL_ADMIN, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by another object in the same assembly, so this instance opens
    ''' and closes that caller's connection rather than one of its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Shared by every call and handed to each BO created or saved here, so all those BOs read and
    ''' write through the same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Identifies the user whose rights _acessoPermitido looks up.
    ''' </summary>
    Dim _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region
#Region "Eventos"
    Public Event AndamentoModeloMedidorDeTanque(ByVal DsAndamento As String)
#End Region
#Region "Consultar"
    ''' <summary>
    ''' Opens the connection, checks the Consultar right, and maps every row of the DAL reader to a
    ''' new BO. The code is passed straight to the DAL with 0 as default, and the DAL decides how it
    ''' filters. An empty reader gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdModeloMedidorDeTanque As Integer = 0) As List(Of ModeloMedidorDeTanqueBO)
        Dim F As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL
        Dim rs As Common.DbDataReader = Nothing
        'cria o objeto de retorno
        Dim returnValue As New List(Of ModeloMedidorDeTanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = F._consultar(BDados, CdModeloMedidorDeTanque)
            ' Each column is tested for DBNull before assignment. A null code or checksum becomes
            ' 0, a null description becomes String.Empty and a null sync flag becomes False, so a
            ' row holding only a description yields a BO with code 0.
            While (rs.Read())
                ' Each BO keeps the BDados reference, which later lets it save or delete itself
                ' through the same connection.
                Dim ModeloMedidorDeTanque As New ModeloMedidorDeTanqueBO(BDados)
                With ModeloMedidorDeTanque
                    If rs.Item("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = 0
                    Else
                        .CdModeloMedidorDeTanque = rs.Item("Cd_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ds_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .DsModeloMedidorDeTanque = String.Empty
                    Else
                        .DsModeloMedidorDeTanque = rs.Item("Ds_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = rs.Item("Ic_Sincronizado")
                    End If
                    If rs.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = rs.Item("No_CheckSum")
                    End If
                End With
                returnValue.Add(ModeloMedidorDeTanque)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any failure, including the permission exception, so the
            ' connection opened above does not stay open after the call.
            BDados.FecharConexao()
            If rs IsNot Nothing Then rs.Close()
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Returns the BO for one code, or Nothing when the reader has no row. Only the first row is
    ''' read even if the DAL returns more.
    ''' </summary>
    Public Function Obter(ByRef CdModeloMedidorDeTanque As Integer) As ModeloMedidorDeTanqueBO
        ' A code of 0 throws before any connection is opened or permission is checked.
        If CdModeloMedidorDeTanque = 0 Then
            Throw New Exception("Erro na consulta da ModeloMedidorDeTanque, não foi informado o código para pesquisa")
        End If
        Dim F As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL
        Dim rs As Common.DbDataReader
        Dim returnValue As ModeloMedidorDeTanqueBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = F._obter(BDados, CdModeloMedidorDeTanque)
            ' The mapping mirrors Consultar, including the DBNull defaults.
            If rs.Read() Then
                Dim ModeloMedidorDeTanque As New ModeloMedidorDeTanqueBO(BDados)
                With ModeloMedidorDeTanque
                    If rs.Item("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = 0
                    Else
                        .CdModeloMedidorDeTanque = rs.Item("Cd_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ds_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .DsModeloMedidorDeTanque = String.Empty
                    Else
                        .DsModeloMedidorDeTanque = rs.Item("Ds_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = rs.Item("Ic_Sincronizado")
                    End If
                    If rs.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = rs.Item("No_CheckSum")
                    End If
                End With
                returnValue = ModeloMedidorDeTanque
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rs IsNot Nothing Then rs.Close()
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing BDados, so the caller must already
    ''' hold the connection open, as objects built with the Friend constructor can. Only the reader
    ''' is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdModeloMedidorDeTanque As Integer = 0) As List(Of ModeloMedidorDeTanqueBO)
        Dim F As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL
        Dim rs As Common.DbDataReader = Nothing
        'cria o objeto de retorno
        Dim returnValue As New List(Of ModeloMedidorDeTanqueBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = F._consultar(BDados, CdModeloMedidorDeTanque)
            While (rs.Read())
                Dim ModeloMedidorDeTanque As New ModeloMedidorDeTanqueBO(BDados)
                With ModeloMedidorDeTanque
                    If rs.Item("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = 0
                    Else
                        .CdModeloMedidorDeTanque = rs.Item("Cd_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ds_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .DsModeloMedidorDeTanque = String.Empty
                    Else
                        .DsModeloMedidorDeTanque = rs.Item("Ds_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = rs.Item("Ic_Sincronizado")
                    End If
                    If rs.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = rs.Item("No_CheckSum")
                    End If
                End With
                returnValue.Add(ModeloMedidorDeTanque)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If rs IsNot Nothing Then rs.Close()
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Same as Obter, including the zero-code rule, but it runs on a connection the caller has
    ''' already opened and leaves that connection open.
    ''' </summary>
    Friend Function _obter(ByRef CdModeloMedidorDeTanque As Integer) As ModeloMedidorDeTanqueBO
        If CdModeloMedidorDeTanque = 0 Then
            Throw New Exception("Erro na consulta da ModeloMedidorDeTanque, não foi informado o código para pesquisa")
        End If
        Dim F As IModeloMedidorDeTanqueDAL = FabricaDeDados.FabricarModeloMedidorDeTanqueDAL
        Dim rs As Common.DbDataReader
        Dim returnValue As ModeloMedidorDeTanqueBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            rs = F._obter(BDados, CdModeloMedidorDeTanque)
            If rs.Read() Then
                Dim ModeloMedidorDeTanque As New ModeloMedidorDeTanqueBO(BDados)
                With ModeloMedidorDeTanque
                    If rs.Item("Cd_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .CdModeloMedidorDeTanque = 0
                    Else
                        .CdModeloMedidorDeTanque = rs.Item("Cd_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ds_ModeloMedidorDeTanque") Is DBNull.Value Then
                        .DsModeloMedidorDeTanque = String.Empty
                    Else
                        .DsModeloMedidorDeTanque = rs.Item("Ds_ModeloMedidorDeTanque")
                    End If
                    If rs.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = False
                    Else
                        .IcSincronizado = rs.Item("Ic_Sincronizado")
                    End If
                    If rs.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = rs.Item("No_CheckSum")
                    End If
                End With
                returnValue = ModeloMedidorDeTanque
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rs IsNot Nothing Then rs.Close()
        End Try
        Return returnValue
    End Function
#End Region
#Region "Salvar"
    ''' <summary>
    ''' Checks the Alterar right on a short-lived connection and closes it. It then reopens the
    ''' connection inside a RequiresNew TransactionScope, so the opening happens while the new
    ''' ambient transaction is current. Only items with FoiAtualizado set are saved.
    ''' </summary>
    Public Sub Salvar(ByRef ModeloMedidorDeTanqueBO As List(Of ModeloMedidorDeTanqueBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Example: with three items of which two are flagged, _salvar runs twice. If the
                ' second call throws, Complete is never reached and disposing the scope rolls back
                ' the first save as well.
                For Each ModeloMedidorDeTanque As ModeloMedidorDeTanqueBO In ModeloMedidorDeTanqueBO
                    If ModeloMedidorDeTanque.FoiAtualizado Then
                        ModeloMedidorDeTanque.DefinirBDados(BDados)
                        ModeloMedidorDeTanque._salvar()
                    End If
                Next
                ' Must be the last step inside Using; without it every change made in the loop is
                ' rolled back when the scope is disposed.
                T.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of Salvar: the item is saved whether or not FoiAtualizado is set, in its
    ''' own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ModeloMedidorDeTanqueBO.DefinirBDados(BDados)
                ModeloMedidorDeTanqueBO._salvar()
                T.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Novo"
    ''' <summary>
    ''' Checks the Alterar right, not Incluir, and returns an empty BO bound to BDados. Finally
    ''' closes the connection after the return value is built, so the BO receives a closed
    ''' connection that Incluir or Salvar reopen.
    ''' </summary>
    Public Function Novo() As ModeloMedidorDeTanqueBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ModeloMedidorDeTanqueBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Incluir"
    ''' <summary>
    ''' Inserts without a TransactionScope and returns whatever integer _incluir produces. The BO is
    ''' bound to this instance's BDados first, so a BO created elsewhere writes through this
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef ModeloMedidorDeTanque As ModeloMedidorDeTanqueBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            'Inclui uma nova ModeloMedidorDeTanque no banco de dados.
            ModeloMedidorDeTanque.DefinirBDados(BDados)
            Return ModeloMedidorDeTanque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Alterar"
    ''' <summary>
    ''' Updates through _alterar on the open connection; no transaction is started here, unlike
    ''' Salvar and Excluir.
    ''' </summary>
    Public Sub Alterar(ByRef ModeloMedidorDeTanque As ModeloMedidorDeTanqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ModeloMedidorDeTanque.DefinirBDados(BDados)
            ModeloMedidorDeTanque._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Excluir"
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' Either all deletions commit or, if any _excluir throws, none do.
    ''' </summary>
    Public Sub Excluir(ByRef ModeloMedidorDeTanqueBO As List(Of ModeloMedidorDeTanqueBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ModeloMedidorDeTanque As ModeloMedidorDeTanqueBO In ModeloMedidorDeTanqueBO
                    ModeloMedidorDeTanque.DefinirBDados(BDados)
                    ModeloMedidorDeTanque._excluir()
                Next
                T.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same check, close, reopen and Complete sequence as the list
    ''' form.
    ''' </summary>
    Public Sub Excluir(ByRef ModeloMedidorDeTanqueBO As ModeloMedidorDeTanqueBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using T As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ModeloMedidorDeTanqueBO.DefinirBDados(BDados)
                ModeloMedidorDeTanqueBO._excluir()
                T.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Métodos Privados"
    ''' <summary>
    ''' Returns True for Consultar, Incluir, Alterar, Excluir and Impremir and throws for any other
    ''' name, so no caller here receives False. The user lookup receives BDados, and each public
    ''' caller opens the connection before calling this.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoLiberado As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)


        Select Case dsMetodo
            Case "Consultar"
                AcessoLiberado = True
            Case "Incluir"
                AcessoLiberado = True
            Case "Alterar"
                AcessoLiberado = True
            Case "Excluir"
                AcessoLiberado = True
            Case "Impremir"
                AcessoLiberado = True
            Case Else
                ' Example: dsMetodo "Imprimir" matches no case, so the message ends with "Imprimir
                ' procure o suporte técnico" after the colon.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return AcessoLiberado

    End Function

#End Region
End Class
