' Acts as the business layer for TEF parameter records, which are keyed by client and TefHouse.
' Each instance owns one database handle from the data factory and hands it to the DAL and to
' every ParametroTEFBO it builds or saves. Public methods open the connection, run the permission
' check, do their work and close the connection in Finally. The Friend variants _consultar and
' _obter skip opening and closing, so the caller must already hold an open connection on BDados.
' Batch saves and deletes reopen the connection inside a new TransactionScope, so all rows of one
' call commit or roll back together.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ParametroTEFBP

    ''' <summary>
    ''' Created once per instance and reused by every method, permission lookup and business object
    ''' that this class binds, so all of them share one connection object.
    ''' </summary>
    Dim _BDados As BancoDeDados = FabricaDeDados.BancoDeDadosBriviLio()
    ''' <summary>
    ''' Set only by the constructor and read by _acessoPermitido to load the user and group on each
    ''' permission check.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO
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
    Public Event AndamentoParametroTEF(ByVal DsAndamento As String)


#Region "Metodos Construtores"
    Sub New(ByVal UsuarioVO As UsuarioVO)

        Me._usuarioVO = UsuarioVO

    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Ira realizar uma consulta na base de dados de parametros TEF
    ''' </summary>
    ''' <param name="IdCliente">Se estiver em 0 (zero) este parametro não entra no critério da pesquisa</param>
    ''' <param name="IdTefHouse">Se estiver em 0 (zero) este parametro não entra no critério da pesquisa</param>
    ''' <param name="DsLoja">Se estiver vazio este parametro não entra no critério da pesquisa</param>
    Public Function Consultar(Optional ByVal IdCliente As Integer = Nothing, _
                      Optional ByVal IdTefHouse As Integer = Nothing, Optional ByVal DsLoja As String = "") _
                                           As List(Of ParametroTEFBO)

        ' The DAL gets the integer zero defaults and the empty store name as given, so any "ignore
        ' this filter" rule is applied there, not here.
        Dim _DAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim _DReader As Common.DbDataReader = Nothing
        Dim _ParametroTEFBOs As New List(Of ParametroTEFBO)
        Try
            ' The connection must be open before _acessoPermitido, because the user and group
            ' lookups use BDados.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DReader = _DAL._consultar(Me.BDados, IdCliente, IdTefHouse, DsLoja)
            Do While _DReader.Read()
                Dim _ParametroTEFBO As New ParametroTEFBO(Me.BDados)
                With _ParametroTEFBO
                    ' Each column is tested for DBNull before conversion, because CStr or CInt on
                    ' DBNull throws. A null DsLoja becomes String.Empty and a null integer column
                    ' becomes Nothing, which is 0 for Integer, so a stored NULL and a stored 0
                    ' read back the same.
                    If _DReader("DsLoja") IsNot DBNull.Value Then .DsLoja = CStr(_DReader("DsLoja")) Else .DsLoja = String.Empty
                    If _DReader("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(_DReader("IdCliente")) Else .IdCliente = Nothing
                    If _DReader("IdTefHouse") IsNot DBNull.Value Then .IdTefHouse = CInt(_DReader("IdTefHouse")) Else .IdTefHouse = Nothing
                    If _DReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DReader("No_CheckSum")) Else .NoCheckSum = Nothing

                End With
                ' Each row becomes its own business object bound to BDados. With no matching rows
                ' the loop never runs, and the method returns an empty list rather than Nothing.
                _ParametroTEFBOs.Add(_ParametroTEFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader in this Finally block. The reader is
            ' closed only when the DAL call got far enough to assign it.
            Me.BDados.FecharConexao()
            If _DReader IsNot Nothing Then
                _DReader.Close()
            End If
        End Try

        Return _ParametroTEFBOs

    End Function

    ''' <summary>
    ''' Obtem um ParametroTEFBO do banco de dados 
    ''' </summary>
    ''' <param name="IdCliente">Codigo do Cliente</param>
    ''' <param name="IdTefHouse">Codigo do TefHouse</param>
    Public Function Obter(ByRef IdCliente As Integer, _
                      ByRef IdTefHouse As Integer) As ParametroTEFBO

        ' For Integer, Nothing compares as 0, so the call is rejected only when both keys are 0.
        ' For example (5, 0) or (0, 7) passes the check, and (0, 0) throws.
        If (IdCliente = Nothing And IdTefHouse = Nothing) Then _
            Throw New Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")

        Dim _DAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()
        Dim _DReader As Common.DbDataReader = Nothing
        Dim _ParametroTEFBO As ParametroTEFBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DReader = _DAL._obter(Me.BDados, IdCliente, IdTefHouse)
            ' Only the first row is read. If there is no row, the method returns Nothing instead
            ' of an empty object, so callers must check for Nothing.
            If _DReader.Read() Then
                _ParametroTEFBO = New ParametroTEFBO(Me.BDados)
                With _ParametroTEFBO

                    If _DReader("DsLoja") IsNot DBNull.Value Then .DsLoja = CStr(_DReader("DsLoja")) Else .DsLoja = String.Empty
                    If _DReader("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(_DReader("IdCliente")) Else .IdCliente = Nothing
                    If _DReader("IdTefHouse") IsNot DBNull.Value Then .IdTefHouse = CInt(_DReader("IdTefHouse")) Else .IdTefHouse = Nothing
                    If _DReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DReader("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _DReader IsNot Nothing Then _DReader.Close()
        End Try

        Return _ParametroTEFBO

    End Function

    ''' <summary>
    ''' Ira realizar uma consulta na base de dados de parametros TEF
    ''' </summary>
    ''' <param name="IdCliente">Se estiver em 0 (zero) este parametro não entra no critério da pesquisa</param>
    ''' <param name="IdTefHouse">Se estiver em 0 (zero) este parametro não entra no critério da pesquisa</param>
    ''' <param name="DsLoja">Se estiver vazio este parametro não entra no critério da pesquisa</param>
    Friend Function _consultar(Optional ByVal IdCliente As Integer = Nothing, _
                      Optional ByVal IdTefHouse As Integer = Nothing, Optional ByVal DsLoja As String = "") _
                                           As List(Of ParametroTEFBO)

        Dim _DAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL
        Dim _DReader As Common.DbDataReader = Nothing
        Dim _ParametroTEFBOs As New List(Of ParametroTEFBO)
        Try
            ' This call does not open the connection, although _acessoPermitido and the DAL both
            ' use BDados. It is meant to run inside an operation that already opened it.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DReader = _DAL._consultar(Me.BDados, IdCliente, IdTefHouse, DsLoja)
            Do While _DReader.Read()
                Dim _ParametroTEFBO As New ParametroTEFBO(Me.BDados)
                With _ParametroTEFBO
                    If _DReader("DsLoja") IsNot DBNull.Value Then .DsLoja = CStr(_DReader("DsLoja")) Else .DsLoja = String.Empty
                    If _DReader("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(_DReader("IdCliente")) Else .IdCliente = Nothing
                    If _DReader("IdTefHouse") IsNot DBNull.Value Then .IdTefHouse = CInt(_DReader("IdTefHouse")) Else .IdTefHouse = Nothing
                    If _DReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DReader("No_CheckSum")) Else .NoCheckSum = Nothing

                End With
                _ParametroTEFBOs.Add(_ParametroTEFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is left open here on purpose, so the outer operation that opened it
            ' can keep using it.
            If _DReader IsNot Nothing Then
                _DReader.Close()
            End If
        End Try

        Return _ParametroTEFBOs

    End Function

    ''' <summary>
    ''' Obtem um ParametroTEFBO do banco de dados 
    ''' </summary>
    ''' <param name="IdCliente">Codigo do Cliente</param>
    ''' <param name="IdTefHouse">Codigo do TefHouse</param>
    Friend Function _obter(ByRef IdCliente As Integer, _
                      ByRef IdTefHouse As Integer) As ParametroTEFBO

        ' Uses the same rule as Obter: only the pair (0, 0) is rejected.
        If (IdCliente = Nothing And IdTefHouse = Nothing) Then _
            Throw New Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")

        Dim _DAL As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()
        Dim _DReader As Common.DbDataReader = Nothing
        Dim _ParametroTEFBO As ParametroTEFBO = Nothing

        Try
            ' The connection is not opened or closed here. As with _consultar, the caller must
            ' already have BDados open.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DReader = _DAL._obter(Me.BDados, IdCliente, IdTefHouse)
            If _DReader.Read() Then
                _ParametroTEFBO = New ParametroTEFBO(Me.BDados)
                With _ParametroTEFBO

                    If _DReader("DsLoja") IsNot DBNull.Value Then .DsLoja = CStr(_DReader("DsLoja")) Else .DsLoja = String.Empty
                    If _DReader("IdCliente") IsNot DBNull.Value Then .IdCliente = CInt(_DReader("IdCliente")) Else .IdCliente = Nothing
                    If _DReader("IdTefHouse") IsNot DBNull.Value Then .IdTefHouse = CInt(_DReader("IdTefHouse")) Else .IdTefHouse = Nothing
                    If _DReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(_DReader("No_CheckSum")) Else .NoCheckSum = Nothing
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _DReader IsNot Nothing Then _DReader.Close()
        End Try

        Return _ParametroTEFBO

    End Function

    ''' <summary>
    ''' Salva varios registros da ParametroTEF ao mesmo tempo.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTEFBO As List(Of ParametroTEFBO))

        Try
            ' The permission check runs on a connection that is closed again before the scope is
            ' created. The connection is then reopened inside the scope, so the saves run under
            ' the new ambient transaction.
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one. If any _salvar throws before Complete, disposing the scope rolls back every
            ' save made in this call.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each _parametroTEFBO As ParametroTEFBO In ParametroTEFBO
                    ' Only objects whose FoiAtualizado is True are written. An empty list, or one
                    ' with no updated items, completes the scope with nothing saved.
                    If _parametroTEFBO.FoiAtualizado Then
                        ' Rebinds each object to this instance's BDados before saving, because
                        ' objects may have been built with another handle.
                        _parametroTEFBO.DefinirBDados(Me.BDados)
                        _parametroTEFBO._salvar()
                    End If
                Next
                TScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, so the connection is closed
            ' whether the transaction committed or rolled back.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salva um registro da ParametroTEF.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTEFBO As ParametroTEFBO)

        Try

            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' Unlike the list version, the object is saved whether or not FoiAtualizado is set.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ParametroTEFBO.DefinirBDados(Me.BDados)
                ParametroTEFBO._salvar()
                TScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the "Alterar" permission and returns an unsaved object already bound to BDados. The
    ''' connection is opened only for the permission check and is closed by Finally after the object
    ''' is built.
    ''' </summary>
    Public Function Novo() As ParametroTEFBO
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ParametroTEFBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inclui um registro de ParametroTEF ao mesmo tempo. 
    ''' </summary>
    Public Function Incluir(ByRef ParametroTEF As ParametroTEFBO) As Integer

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ParametroTEF.DefinirBDados(Me.BDados)
            Return ParametroTEF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Altera um registro do ParametroTEF ao mesmo tempo.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroTEF As ParametroTEFBO)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParametroTEF.DefinirBDados(Me.BDados)
            ParametroTEF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Cria uma transação para varios deletes de ParametroTEF ao mesmo tempo. 
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTEFBO As List(Of ParametroTEFBO), _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Every item in the list is deleted, with no FoiAtualizado filter. If one _excluir
                ' fails, the scope is disposed without Complete, so the deletes already made in
                ' this call are rolled back.
                For Each _parametroTEFBO As ParametroTEFBO In ParametroTEFBO
                    _parametroTEFBO.DefinirBDados(Me.BDados)
                    _parametroTEFBO._excluir()
                Next
                TScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Cria uma transação para deletar um registro de ParametroTEF de cada vez
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTEFBO As ParametroTEFBO, _
                       Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            ' Wraps a single delete in its own RequiresNew transaction, so it commits
            ' independently of any transaction the caller holds.
            Using TScope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ParametroTEFBO.DefinirBDados(Me.BDados)
                ParametroTEFBO._excluir()
                TScope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Needs BDados open, because the user and then the group are loaded through Contexto before
    ''' any decision. A failure in either lookup throws before the method name is examined.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _PermissaoUsuario As Boolean = False

        Dim _usuario As UsuarioBO = Contexto._obterUsuario(Me.BDados, Me._usuarioVO)
        Dim _GrupoUsuarioBO As GrupoUsuarioBO = Contexto._obterGrupoUsuario(Me.BDados, _usuario.IdGrupoUsuario)

        ' In the code shown, the result depends only on dsMetodo. Each of the five known names
        ' returns True, and any other name throws instead of returning False. For example,
        ' "Consultar" returns True and "Relatorio" raises ErroGenericoException.
        Select Case dsMetodo
            Case "Consultar"
                Return True

            Case "Incluir"
                Return True

            Case "Alterar"
                Return True

            Case "Excluir"
                Return True

            Case "Imprimir"
                Return True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

    End Function


#End Region

End Class
