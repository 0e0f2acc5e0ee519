' Business layer for NCM item records. Each public method opens the module's database connection,
' checks the action name through _acessoPermitido, and then passes the work on. Reads go to an
' INCMItemDAL from FabricaDeDados; writes go to the NCMItemBO itself. The connection is closed in
' Finally. Read methods turn each DbDataReader row into an NCMItemBO bound to the same
' BancoDeDados, mapping database nulls to 0 or False. Batch saves and deletes close the connection
' after the permission check and reopen it inside a new TransactionScope, so all writes of one
' call commit or roll back together. The Friend variants neither open nor close the connection, so
' they must run on one the caller already opened.
Imports System.Xml.Serialization
Imports System.Transactions

Imports BriviLio.Valor.Utilidades

''' <summary>
''' Holds one BancoDeDados and one user for its whole lifetime. Every method shares these two
''' fields, so items this class reads, creates or saves are bound to this instance's connection.
''' </summary>
Public Class NCMItemBP

#Region "Variaveis"

    ''' <summary>
    ''' Connection wrapper set by the constructor and passed into each NCMItemBO and DAL call, so
    ''' they all work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User that _acessoPermitido resolves before each operation.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtor"

    ''' <summary>
    ''' The parameterless form always throws, so any instance must name a system module or receive
    ''' an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMItemBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module with an empty second argument; each Case
    ''' differs only in the module value passed through.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ADM : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ADM, "")
            Case Comum.Enumerador.ModuloSistema.BPE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BPE, "")
            Case Comum.Enumerador.ModuloSistema.CTE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Comum.Enumerador.ModuloSistema.EST : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EST, "")
            Case Comum.Enumerador.ModuloSistema.FIN : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FIN, "")
            Case Comum.Enumerador.ModuloSistema.LOJ : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LOJ, "")
            Case Comum.Enumerador.ModuloSistema.MDFE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
            Case Comum.Enumerador.ModuloSistema.NFE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.NFSE : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSE, "")
            Case Comum.Enumerador.ModuloSistema.NFP : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFP, "")
            Case Comum.Enumerador.ModuloSistema.OFX : Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend overload that shares an existing BancoDeDados, so other code in the assembly can run
    ''' this class's Friend methods on a connection it already holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#Region "Eventos"

    Public Delegate Sub AndamentoNCMItemEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoNCMItem As AndamentoNCMItemEventHandler

#End Region

#Region "Metodo Consultar"

    ''' <summary>
    ''' Returns every row the DAL yields for the given codes. -1 is the default for each code and is
    ''' the same value Obter treats as not supplied. No rows gives an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMItemBO)
        Dim _NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaNCMItemBO As New List(Of NCMItemBO)

        Try
            ' The connection must be open before _acessoPermitido, because that check loads the
            ' user through Me.BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL receives this instance's BancoDeDados, so the query runs on the connection
            ' just opened.
            Reader = _NCMItemDAL._consultar(Me.BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            Do While Reader.Read
                ' Each item keeps a reference to this BancoDeDados so its own later _salvar,
                ' _alterar or _excluir calls can reuse it.
                Dim oNCMItemBO As New NCMItemBO(Me.BDados)
                With oNCMItemBO
                    ' Null columns become 0, or False for Ic_Sincronizado, so a returned item
                    ' never carries DBNull; a row whose Cd_NCMPosicao is null yields CdNCMPosicao
                    ' = 0.
                    If Not Reader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = Reader.Item("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not Reader.Item("Cd_NCMItem") Is DBNull.Value Then .CdNCMItem = Reader.Item("Cd_NCMItem") Else .CdNCMItem = 0
                    If Not Reader.Item("Cd_NCMPosicao") Is DBNull.Value Then .CdNCMPosicao = Reader.Item("Cd_NCMPosicao") Else .CdNCMPosicao = 0
                    If Not Reader.Item("Cd_NCMSubPosicao") Is DBNull.Value Then .CdNCMSubPosicao = Reader.Item("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = 0
                    If Not Reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaNCMItemBO.Add(oNCMItemBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike. If the permission check throws, Reader is still
            ' Nothing and only the connection is closed.
            Me.BDados.FecharConexao()

            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaNCMItemBO
    End Function

    ''' <summary>
    ''' Returns the first row only, or Nothing when the DAL finds none.
    ''' </summary>
    Public Function Obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMItemBO
        ' The test uses And, so the call is rejected only when all four codes are -1; Obter(5, -1,
        ' -1, -1) passes and goes to the DAL unchanged.
        If CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMItem, não foi informado o código para pesquisa")
        End If

        Dim _NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
        Dim Reader As Common.DbDataReader
        Dim NCMItemBO As NCMItemBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = _NCMItemDAL._obter(Me.BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            If Reader.Read Then
                Dim oNCMItemBO As New NCMItemBO(Me.BDados)
                With oNCMItemBO
                    If Not Reader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = Reader.Item("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not Reader.Item("Cd_NCMItem") Is DBNull.Value Then .CdNCMItem = Reader.Item("Cd_NCMItem") Else .CdNCMItem = 0
                    If Not Reader.Item("Cd_NCMPosicao") Is DBNull.Value Then .CdNCMPosicao = Reader.Item("Cd_NCMPosicao") Else .CdNCMPosicao = 0
                    If Not Reader.Item("Cd_NCMSubPosicao") Is DBNull.Value Then .CdNCMSubPosicao = Reader.Item("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = 0
                    If Not Reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With

                NCMItemBO = oNCMItemBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return NCMItemBO
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar but neither opens nor closes the connection, so the caller
    ''' must already have Me.BDados open; the reader is still closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdNCMCapitulo As Integer = -1, Optional CdNCMItem As Integer = -1, Optional CdNCMPosicao As Integer = -1, Optional CdNCMSubPosicao As Integer = -1) As List(Of NCMItemBO)
        Dim _NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaNCMItemBO As New List(Of NCMItemBO)

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = _NCMItemDAL._consultar(Me.BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            Do While Reader.Read
                Dim oNCMItemBO As New NCMItemBO(Me.BDados)
                With oNCMItemBO
                    If Not Reader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = Reader.Item("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not Reader.Item("Cd_NCMItem") Is DBNull.Value Then .CdNCMItem = Reader.Item("Cd_NCMItem") Else .CdNCMItem = 0
                    If Not Reader.Item("Cd_NCMPosicao") Is DBNull.Value Then .CdNCMPosicao = Reader.Item("Cd_NCMPosicao") Else .CdNCMPosicao = 0
                    If Not Reader.Item("Cd_NCMSubPosicao") Is DBNull.Value Then .CdNCMSubPosicao = Reader.Item("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = 0
                    If Not Reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaNCMItemBO.Add(oNCMItemBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally

            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaNCMItemBO
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter: same all -1 guard and single-row result, with opening and
    ''' closing left to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdNCMCapitulo As Integer, ByRef CdNCMItem As Integer, ByRef CdNCMPosicao As Integer, ByRef CdNCMSubPosicao As Integer) As NCMItemBO
        If CdNCMCapitulo = -1 And CdNCMItem = -1 And CdNCMPosicao = -1 And CdNCMSubPosicao = -1 Then
            Throw New Exception("Erro na consulta da NCMItem, não foi informado o código para pesquisa")
        End If

        Dim _NCMItemDAL As INCMItemDAL = FabricaDeDados.FabricarNCMItemDAL()
        Dim Reader As Common.DbDataReader
        Dim NCMItemBO As NCMItemBO = Nothing

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = _NCMItemDAL._obter(Me.BDados, CdNCMCapitulo, CdNCMItem, CdNCMPosicao, CdNCMSubPosicao)

            If Reader.Read Then
                Dim oNCMItemBO As New NCMItemBO(Me.BDados)
                With oNCMItemBO
                    If Not Reader.Item("Cd_NCMCapitulo") Is DBNull.Value Then .CdNCMCapitulo = Reader.Item("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not Reader.Item("Cd_NCMItem") Is DBNull.Value Then .CdNCMItem = Reader.Item("Cd_NCMItem") Else .CdNCMItem = 0
                    If Not Reader.Item("Cd_NCMPosicao") Is DBNull.Value Then .CdNCMPosicao = Reader.Item("Cd_NCMPosicao") Else .CdNCMPosicao = 0
                    If Not Reader.Item("Cd_NCMSubPosicao") Is DBNull.Value Then .CdNCMSubPosicao = Reader.Item("Cd_NCMSubPosicao") Else .CdNCMSubPosicao = 0
                    If Not Reader.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Reader.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not Reader.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Reader.Item("No_CheckSum") Else .NoCheckSum = 0
                End With

                NCMItemBO = oNCMItemBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return NCMItemBO
    End Function

#End Region

#Region "Metodo Salvar"

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction. An empty
    ''' list, or one with no changed items, completes the scope without writing.
    ''' </summary>
    Public Sub Salvar(ByRef NCMItemBO As List(Of NCMItemBO))
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the permission check so the next open happens inside the
            ' TransactionScope, where the connection can join that transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one, so
            ' this batch commits on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each oNCMItemBO As NCMItemBO In NCMItemBO
                    If oNCMItemBO.FoiAtualizado Then
                        ' Rebinding each item to this connection covers items read or created
                        ' through another BancoDeDados.
                        oNCMItemBO.DefinirBDados(Me.BDados)
                        oNCMItemBO._salvar()
                    End If
                Next

                ' If any _salvar throws, this line is skipped and disposing the scope rolls back
                ' every earlier save in the loop.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form with the same close, reopen and transaction steps; the item is saved
    ''' whatever its FoiAtualizado value.
    ''' </summary>
    Public Sub Salvar(ByRef NCMItemBO As NCMItemBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                NCMItemBO.DefinirBDados(Me.BDados)
                NCMItemBO._salvar()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Metodo Incluir"

    ''' <summary>
    ''' Permission is checked under Alterar, not Incluir. The new item is only bound to the
    ''' connection, and nothing is written until Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As NCMItemBO
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New NCMItemBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            ' The returned item is already built when Finally runs, so closing the connection here
            ' does not affect it.
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the item's _incluir. No TransactionScope is used, so this
    ''' write is not grouped with any other in this class.
    ''' </summary>
    Public Function Incluir(ByRef NCMItem As NCMItemBO) As Integer

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            NCMItem.DefinirBDados(Me.BDados)

            Return NCMItem._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Metodo Alterar"

    ''' <summary>
    ''' A single write with no TransactionScope, as in Incluir; the item's own _alterar does the
    ''' work on this connection.
    ''' </summary>
    Public Sub Alterar(ByRef NCMItem As NCMItemBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            NCMItem.DefinirBDados(Me.BDados)

            NCMItem._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Metodo Excluir"

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction; if any _excluir fails, the
    ''' deletions before it are rolled back with the scope.
    ''' </summary>
    Public Sub Excluir(ByRef NCMItemBO As List(Of NCMItemBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each oNCMItemBO As NCMItemBO In NCMItemBO
                    oNCMItemBO.DefinirBDados(Me.BDados)
                    oNCMItemBO._excluir()
                Next

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete with the same permission check, close-and-reopen and transaction steps as
    ''' the list form.
    ''' </summary>
    Public Sub Excluir(ByRef NCMItemBO As NCMItemBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                NCMItemBO.DefinirBDados(Me.BDados)
                NCMItemBO._excluir()

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Controle de Acesso ao Modulo"

    ''' <summary>
    ''' Maps an action name to a permission result. Each of Consultar, Incluir, Alterar, Excluir and
    ''' Imprimir gives True, and any other name throws ErroGenericoException, so a misspelled name
    ''' fails instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False

        ' Resolves the user against Me.BDados, which is why every public caller opens the
        ' connection before this check and the Friend methods need it already open.
        Dim oUsuarioBO As UsuarioBO = BriviLio.Valor.Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Retorno
    End Function

#End Region

End Class
