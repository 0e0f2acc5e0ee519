' Provides the data operations for receivable-account groups (GrupoContaAReceberBO) on top of a
' BancoDeDados handle chosen per system module and a user value object. Reads go through a DAL
' built by FabricaDeDados, and each returned row is mapped field by field into a new BO bound to
' the same BancoDeDados. Writes are handed to the BO's own _salvar, _incluir, _alterar or _excluir
' after DefinirBDados binds it to this class's BancoDeDados. Public methods open and close the
' connection themselves, while the Friend methods prefixed with an underscore leave the connection
' alone and expect the caller to have it open. Every operation first calls _acessoPermitido, which
' loads the user through BDados, so the connection has to be open before that check.
Imports System.Transactions
Imports System.Data.Common

Public Class GrupoContaAReceberBP
#Region "Atributos"

    ''' <summary>
    ''' Set once by a constructor and shared by every call and by every BO this class creates or
    ''' binds.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO
#End Region
#Region "Construtor"
    Public Sub New()
        ' Always throws, so an instance can only be built from a module value or from an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoContaAReceberBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados, built with an empty second argument; a
        ' module value outside these cases leaves _BDados as Nothing.
        Select Case NoModuloSistema

            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")

            Case Comum.Enumerador.ModuloSistema.OrdemDeServico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OrdemDeServico, "")

            Case Comum.Enumerador.ModuloSistema.PreVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PreVenda, "")

            Case Comum.Enumerador.ModuloSistema.Analista
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Analista, "")

            Case Comum.Enumerador.ModuloSistema.Auditoria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Auditoria, "")

            Case Comum.Enumerador.ModuloSistema.EmissorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissorCTe, "")

            Case Comum.Enumerador.ModuloSistema.EmissorNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissorNFe, "")

            Case Comum.Enumerador.ModuloSistema.Maquinas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Maquinas, "")

            Case Comum.Enumerador.ModuloSistema.EmissorNFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissorNFSe, "")

            Case Comum.Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")

            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")

            Case Comum.Enumerador.ModuloSistema.EmissorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissorMDFe, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados supplied by the caller instead of creating one, so this instance works
    ''' on the caller's handle.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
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

#Region "Eventos"
    Public Event AndamentoGrupoContaAReceber(ByVal DsAndamento As String)
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' The default code of 0 is passed to the DAL unchanged; whether it means all groups is decided
    ''' there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdGrupoContaAReceber As Integer = 0) As List(Of GrupoContaAReceberBO)
        Dim GrupoContaAReceberDAL As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL
        Dim dr As DbDataReader = Nothing
        Dim ListaRetorno As New List(Of GrupoContaAReceberBO)
        Try
            ' Opened before the permission check because _acessoPermitido fetches the user through
            ' BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoContaAReceberDAL._consultar(BDados, CdGrupoContaAReceber)

            ' Each row becomes one BO. A DBNull code or flag becomes Nothing, a DBNull name
            ' becomes "" and a DBNull checksum becomes 0, so callers get no DBNull values.
            While (dr.Read())
                Dim GrupoContaAReceberBO As New GrupoContaAReceberBO(BDados)

                With GrupoContaAReceberBO
                    If Not dr("Cd_GrupoContaAReceber") Is DBNull.Value Then
                        .CdGrupoContaAReceber = dr("Cd_GrupoContaAReceber")
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_GrupoContaAReceber") Is DBNull.Value Then
                        .NmGrupoContaAReceber = dr("Nm_GrupoContaAReceber")
                    Else
                        .NmGrupoContaAReceber = ""
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaRetorno.Add(GrupoContaAReceberBO)
            End While
        Catch ex As Exception
            ' Throw ex rethrows the same exception object, and its stack trace restarts at this
            ' line.
            Throw ex
        Finally
            ' Runs on success and on failure: the connection is closed, then the reader is closed
            ' if the DAL returned one.
            Me.BDados.FecharConexao()
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return ListaRetorno
    End Function
    Public Function Obter(ByRef CdGrupoContaAReceber As Integer) As GrupoContaAReceberBO
        ' For an Integer, Nothing is 0, so Obter(0) throws here before any connection is opened,
        ' while Obter(5) goes on to the query.
        If CdGrupoContaAReceber = Nothing Then
            Throw New Exception("Erro na consulta da GrupoContaAReceber, não foi informado o código para pesquisa")
        End If

        Dim GrupoContaAReceberDAL As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL
        ' Declared without an initializer, it still starts as Nothing, so the Finally check holds
        ' if a failure happens before _obter returns.
        Dim dr As DbDataReader
        Dim GrupoContaAReceberBO As GrupoContaAReceberBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoContaAReceberDAL._obter(BDados, CdGrupoContaAReceber)
            ' Only the first row is read. If there is no row, the method returns Nothing rather
            ' than throwing.
            If dr.Read() Then
                GrupoContaAReceberBO = New GrupoContaAReceberBO(BDados)

                With GrupoContaAReceberBO
                    If Not dr("Cd_GrupoContaAReceber") Is DBNull.Value Then
                        .CdGrupoContaAReceber = dr("Cd_GrupoContaAReceber")
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_GrupoContaAReceber") Is DBNull.Value Then
                        .NmGrupoContaAReceber = dr("Nm_GrupoContaAReceber")
                    Else
                        .NmGrupoContaAReceber = ""
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return GrupoContaAReceberBO
    End Function
#End Region

#Region "Metodos de uso interno pelo BPIW"
    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection, so BDados must
    ''' already be open (for example by a caller built with the Friend constructor). Only the reader
    ''' is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdGrupoContaAReceber As Integer = 0) As List(Of GrupoContaAReceberBO)
        Dim GrupoContaAReceberDAL As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL
        Dim dr As DbDataReader = Nothing
        Dim ListaRetorno As New List(Of GrupoContaAReceberBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoContaAReceberDAL._consultar(Me.BDados, CdGrupoContaAReceber)

            While (dr.Read())
                Dim GrupoContaAReceberBO As New GrupoContaAReceberBO(BDados)

                With GrupoContaAReceberBO
                    If Not dr("Cd_GrupoContaAReceber") Is DBNull.Value Then
                        .CdGrupoContaAReceber = dr("Cd_GrupoContaAReceber")
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_GrupoContaAReceber") Is DBNull.Value Then
                        .NmGrupoContaAReceber = dr("Nm_GrupoContaAReceber")
                    Else
                        .NmGrupoContaAReceber = ""
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ListaRetorno.Add(GrupoContaAReceberBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return ListaRetorno
    End Function
    ''' <summary>
    ''' Same as Obter but leaves the connection state to the caller. A code of 0 is still rejected,
    ''' and a missing row still yields Nothing.
    ''' </summary>
    Friend Function _obter(ByRef CdGrupoContaAReceber As Integer) As GrupoContaAReceberBO
        If CdGrupoContaAReceber = Nothing Then
            Throw New Exception("Erro na consulta da GrupoContaAReceber, não foi informado o código para pesquisa")
        End If

        Dim GrupoContaAReceberDAL As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL
        Dim dr As DbDataReader
        Dim GrupoContaAReceberBO As GrupoContaAReceberBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = GrupoContaAReceberDAL._obter(BDados, CdGrupoContaAReceber)
            If dr.Read() Then
                GrupoContaAReceberBO = New GrupoContaAReceberBO(BDados)

                With GrupoContaAReceberBO
                    If Not dr("Cd_GrupoContaAReceber") Is DBNull.Value Then
                        .CdGrupoContaAReceber = dr("Cd_GrupoContaAReceber")
                    Else
                        .CdGrupoContaAReceber = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If Not dr("Nm_GrupoContaAReceber") Is DBNull.Value Then
                        .NmGrupoContaAReceber = dr("Nm_GrupoContaAReceber")
                    Else
                        .NmGrupoContaAReceber = ""
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If (dr IsNot Nothing) Then
                dr.Close()
            End If
        End Try

        Return GrupoContaAReceberBO
    End Function
#End Region

#Region "Metodos de Gravacao"

#Region "Salvar"
    ''' <summary>
    ''' Opens the connection only for the permission check, then closes it, so that the connection
    ''' used for writing is opened inside the new TransactionScope.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoContaAReceberBO As List(Of GrupoContaAReceberBO))
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own, apart from any ambient one the caller
            ' has open.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each item As GrupoContaAReceberBO In GrupoContaAReceberBO
                    ' Only items flagged by FoiAtualizado are written; the rest are skipped. An
                    ' empty list completes the scope with nothing written.
                    If item.FoiAtualizado Then
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' If any _salvar throws, this line is never reached and disposing the scope does
                ' not commit, so either every changed item is saved or none is.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, it saves the item without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoContaAReceberBO As GrupoContaAReceberBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoContaAReceberBO.DefinirBDados(BDados)
                GrupoContaAReceberBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Gated by the "Alterar" permission, not "Incluir". It returns a new BO bound to BDados, and
    ''' the connection is closed by Finally once the method returns.
    ''' </summary>
    Public Function Novo() As GrupoContaAReceberBO
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New GrupoContaAReceberBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Returns the Integer produced by the BO's _incluir. It runs without a TransactionScope, on
    ''' the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef GrupoContaAReceber As GrupoContaAReceberBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            GrupoContaAReceber.DefinirBDados(BDados)
            Return GrupoContaAReceber._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Runs without a TransactionScope, so _alterar's writes rely only on the connection opened
    ''' here.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoContaAReceber As GrupoContaAReceberBO)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            GrupoContaAReceber.DefinirBDados(BDados)
            GrupoContaAReceber._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew scope.
    ''' A failure on any item leaves the scope uncompleted, so none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoContaAReceberBO As List(Of GrupoContaAReceberBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each GrupoContaAReceber As GrupoContaAReceberBO In GrupoContaAReceberBO
                    GrupoContaAReceber.DefinirBDados(BDados)
                    GrupoContaAReceber._excluir()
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
    ''' Single-item form of the list overload, with the same close-then-reopen order so the delete
    ''' runs inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoContaAReceberBO As GrupoContaAReceberBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                GrupoContaAReceberBO.DefinirBDados(BDados)
                GrupoContaAReceberBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
#End Region

#End Region

#Region "Permissao"
    ''' <summary>
    ''' Grants access only by operation name. "Consultar", "Incluir", "Alterar", "Excluir" and
    ''' "Impremir" each return True, and any other string throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        ' Looked up through BDados before the name is checked, which is why every caller opens the
        ' connection first.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            Case Else
                ' An unknown name such as "Imprimir" lands here, and the message carries that name
                ' followed by the support hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function
#End Region

End Class
