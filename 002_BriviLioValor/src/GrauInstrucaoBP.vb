' Business-layer service for GrauInstrucao records. It reads rows through an IGrauInstrucaoDAL
' obtained from FabricaDeDados and maps each row into a GrauInstrucaoBO. For saves, inserts,
' changes and deletes it hands its own BancoDeDados to each GrauInstrucaoBO and calls that
' object's own methods. Every public method opens the connection, runs _acessoPermitido with an
' action name, and closes the connection in Finally. Batch saves and deletes close the connection
' after the check and reopen it inside a new TransactionScope, so the whole batch commits
' together. The Friend _consultar and _obter skip opening and closing, so they run on whatever
' connection state a caller sharing the same BancoDeDados has set up.
Imports BriviLio.Valor.Util
Imports BriviLio.Valor.Comum
Public Class GrauInstrucaoBP
    ''' <summary>
    ''' Connection wrapper used by every method and handed to each GrauInstrucaoBO; the public
    ''' methods open and close it, while the Friend ones leave it as the caller set it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Parameterless construction always throws, so an instance can only be built with a module or
    ''' with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrauInstrucaoBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, each with an empty second argument. A
    ''' module value not named in the Select leaves _BDados unset, and the first method that touches
    ''' BDados would then fail. Both parameters are ByRef, but neither is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Admin
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Admin, "")
            Case Comum.Enumerador.ModuloSistema.Financas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financas, "")
            Case Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Comum.Enumerador.ModuloSistema.Auditoria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Auditoria, "")
            Case Comum.Enumerador.ModuloSistema.Sindico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sindico, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabilidade, "")
            Case Comum.Enumerador.ModuloSistema.FolhaPagamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FolhaPagamento, "")
            Case Comum.Enumerador.ModuloSistema.Servicos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servicos, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds, so this instance's _consultar and _obter run
    ''' on that caller's connection and transaction instead of opening their own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reaches the shared connection wrapper through this property rather than through
    ''' the field.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoGrauInstrucao(ByVal DsAndamento As String)
    ''' <summary>
    ''' Opens the connection, checks the "Consultar" permission, then maps every row the data layer
    ''' returns into a new GrauInstrucaoBO bound to BDados. CdGrauInstrucao defaults to 0 and is
    ''' passed to the DAL unchanged. An empty reader yields an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdGrauInstrucao As Byte = 0) As List(Of GrauInstrucaoBO)
        Dim GrauInstrucaoDAL As IGrauInstrucaoDAL
        GrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL
        ' Initialised to Nothing so the Finally guard can tell whether the DAL was ever reached,
        ' for example when the permission check throws.
        Dim drGrauInstrucao As Common.DbDataReader = Nothing
        Dim GrauInstrucaos As New List(Of GrauInstrucaoBO)
        Try
            ' Opened before the check because _acessoPermitido hands BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para consultar")
            End If
            drGrauInstrucao = GrauInstrucaoDAL._consultar(BDados, CdGrauInstrucao)
            Dim GrauInstrucao As GrauInstrucaoBO
            While drGrauInstrucao.Read
                GrauInstrucao = New GrauInstrucaoBO(BDados)
                With GrauInstrucao
                    ' Each column is read by name, and a DBNull falls back to 0, Nothing,
                    ' String.Empty or 0, so the object never holds DBNull. CType to Byte throws an
                    ' overflow error if the stored code is outside 0 to 255.
                    If drGrauInstrucao("Cd_GrauInstrucao") IsNot DBNull.Value Then .CdGrauInstrucao = CType(drGrauInstrucao("Cd_GrauInstrucao"), Byte) Else .CdGrauInstrucao = 0
                    If drGrauInstrucao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drGrauInstrucao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drGrauInstrucao("Nm_GrauInstrucao") IsNot DBNull.Value Then .NmGrauInstrucao = CType(drGrauInstrucao("Nm_GrauInstrucao"), String) Else .NmGrauInstrucao = String.Empty
                    If drGrauInstrucao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drGrauInstrucao("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                GrauInstrucaos.Add(GrauInstrucao)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader second, whether the loop finished or
            ' threw.
            BDados.FecharConexao()
            If Not drGrauInstrucao Is Nothing Then drGrauInstrucao.Close()
        End Try
        Return GrauInstrucaos
    End Function

    ''' <summary>
    ''' Single-record read. A code of 0 throws before any connection is opened; otherwise only the
    ''' first row is mapped, and Nothing is returned when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdGrauInstrucao As Byte) As GrauInstrucaoBO
        If CdGrauInstrucao = 0 Then Throw New Exception("Erro na consulta da GrauInstrucao, não foi informado o código para pesquisa")
        Dim GrauInstrucaoDAL As IGrauInstrucaoDAL
        GrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL
        Dim drGrauInstrucao As Common.DbDataReader
        Dim GrauInstrucao As GrauInstrucaoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para consultar")
            End If
            drGrauInstrucao = GrauInstrucaoDAL._obter(BDados, CdGrauInstrucao)
            ' Read is called once, so any further rows from the DAL are ignored.
            If drGrauInstrucao.Read Then
                GrauInstrucao = New GrauInstrucaoBO(BDados)
                With GrauInstrucao
                    If drGrauInstrucao("Cd_GrauInstrucao") IsNot DBNull.Value Then .CdGrauInstrucao = CType(drGrauInstrucao("Cd_GrauInstrucao"), Byte) Else .CdGrauInstrucao = 0
                    If drGrauInstrucao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drGrauInstrucao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drGrauInstrucao("Nm_GrauInstrucao") IsNot DBNull.Value Then .NmGrauInstrucao = CType(drGrauInstrucao("Nm_GrauInstrucao"), String) Else .NmGrauInstrucao = String.Empty
                    If drGrauInstrucao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drGrauInstrucao("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drGrauInstrucao Is Nothing Then drGrauInstrucao.Close()
        End Try
        Return GrauInstrucao
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao. The caller must already
    ''' have BDados open, as through the Friend constructor, and the connection stays open
    ''' afterwards; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdGrauInstrucao As Byte = 0) As List(Of GrauInstrucaoBO)
        Dim GrauInstrucaoDAL As IGrauInstrucaoDAL
        GrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL
        Dim drGrauInstrucao As Common.DbDataReader = Nothing
        Dim GrauInstrucaos As New List(Of GrauInstrucaoBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para consultar")
            End If
            drGrauInstrucao = GrauInstrucaoDAL._consultar(BDados, CdGrauInstrucao)
            Dim GrauInstrucao As GrauInstrucaoBO
            While drGrauInstrucao.Read
                GrauInstrucao = New GrauInstrucaoBO(BDados)
                With GrauInstrucao
                    If drGrauInstrucao("Cd_GrauInstrucao") IsNot DBNull.Value Then .CdGrauInstrucao = CType(drGrauInstrucao("Cd_GrauInstrucao"), Byte) Else .CdGrauInstrucao = 0
                    If drGrauInstrucao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drGrauInstrucao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drGrauInstrucao("Nm_GrauInstrucao") IsNot DBNull.Value Then .NmGrauInstrucao = CType(drGrauInstrucao("Nm_GrauInstrucao"), String) Else .NmGrauInstrucao = String.Empty
                    If drGrauInstrucao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drGrauInstrucao("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                GrauInstrucaos.Add(GrauInstrucao)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not drGrauInstrucao Is Nothing Then drGrauInstrucao.Close()
        End Try
        Return GrauInstrucaos
    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter, with the same zero-code check and single-row
    ''' mapping; the caller owns opening and closing BDados.
    ''' </summary>
    Friend Function _obter(ByRef CdGrauInstrucao As Byte) As GrauInstrucaoBO
        If CdGrauInstrucao = 0 Then Throw New Exception("Erro na consulta da GrauInstrucao, não foi informado o código para pesquisa")
        Dim GrauInstrucaoDAL As IGrauInstrucaoDAL
        GrauInstrucaoDAL = FabricaDeDados.FabricarGrauInstrucaoDAL
        Dim drGrauInstrucao As Common.DbDataReader
        Dim GrauInstrucao As GrauInstrucaoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para consultar")
            End If
            drGrauInstrucao = GrauInstrucaoDAL._obter(BDados, CdGrauInstrucao)
            If drGrauInstrucao.Read Then
                GrauInstrucao = New GrauInstrucaoBO(BDados)
                With GrauInstrucao
                    If drGrauInstrucao("Cd_GrauInstrucao") IsNot DBNull.Value Then .CdGrauInstrucao = CType(drGrauInstrucao("Cd_GrauInstrucao"), Byte) Else .CdGrauInstrucao = 0
                    If drGrauInstrucao("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drGrauInstrucao("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drGrauInstrucao("Nm_GrauInstrucao") IsNot DBNull.Value Then .NmGrauInstrucao = CType(drGrauInstrucao("Nm_GrauInstrucao"), String) Else .NmGrauInstrucao = String.Empty
                    If drGrauInstrucao("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drGrauInstrucao("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not drGrauInstrucao Is Nothing Then drGrauInstrucao.Close()
        End Try
        Return GrauInstrucao
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. The permission check runs on its own short-lived connection, then
    ''' the connection is reopened inside a RequiresNew TransactionScope. Only items whose
    ''' FoiAtualizado is set are written, and a list with no changed items still completes an empty
    ''' scope.
    ''' </summary>
    Public Sub Salvar(ByRef GrauInstrucaoBO As List(Of GrauInstrucaoBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para salvar")
            End If
            ' Closing before the scope and reopening inside it makes the connection open while the
            ' new ambient transaction exists, instead of before it.
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each GrauInstrucao As GrauInstrucaoBO In GrauInstrucaoBO
                    ' Unchanged items are skipped: a list of three with one changed item issues a
                    ' single _salvar.
                    If GrauInstrucao.FoiAtualizado Then
                        GrauInstrucao.DefinirBDados(BDados)
                        GrauInstrucao._salvar()
                    End If

                Next
                ' Reached only if every _salvar returned. An exception skips Complete, so
                ' disposing the scope rolls back all writes of the batch.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of the batch Salvar, with the same close-and-reopen sequence, but it
    ''' calls _salvar without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef GrauInstrucaoBO As GrauInstrucaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                GrauInstrucaoBO.DefinirBDados(BDados)
                GrauInstrucaoBO._salvar()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission, not "Incluir", and returns an unsaved GrauInstrucaoBO
    ''' bound to BDados. The connection is closed again before the caller receives it.
    ''' </summary>
    Public Function Novo() As GrauInstrucaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para Alterar")
            End If
            Dim GrauInstrucaoBO As New GrauInstrucaoBO(BDados)
            Return GrauInstrucaoBO
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks "Incluir", binds the object to BDados and returns the Integer from _incluir. Unlike
    ''' Salvar and Excluir, it opens no TransactionScope, so the insert runs on the plain
    ''' connection.
    ''' </summary>
    Public Function Incluir(ByRef GrauInstrucao As GrauInstrucaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para Incluir")
            End If
            GrauInstrucao.DefinirBDados(BDados)
            Return GrauInstrucao._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Same shape as Incluir, under the "Alterar" permission, calling _alterar with no
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef GrauInstrucao As GrauInstrucaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para Alterar")
            End If
            GrauInstrucao.DefinirBDados(BDados)
            GrauInstrucao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list inside one RequiresNew TransactionScope, with no
    ''' FoiAtualizado filter. If any _excluir throws, Complete is skipped and none of the deletions
    ''' are kept.
    ''' </summary>
    Public Sub Excluir(ByRef GrauInstrucaoBO As List(Of GrauInstrucaoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each GrauInstrucao As GrauInstrucaoBO In GrauInstrucaoBO
                    GrauInstrucao.DefinirBDados(BDados)
                    GrauInstrucao._excluir()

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
    ''' Single-item delete using the same check, close, and reopen-in-scope sequence as the batch
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef GrauInstrucaoBO As GrauInstrucaoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException($"Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                GrauInstrucaoBO.DefinirBDados(BDados)
                GrauInstrucaoBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an action name to a permission, loading the user through Contexto._obterUsuario on each
    ''' call. Each of the five listed names yields True. Any other string, including a misspelling
    ''' of one of them, throws ErroGenericoException instead of returning False. Callers throw their
    ''' own message when the result is False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim Permitido As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                'permissão consulatar
                Permitido = True
            Case "Incluir"
                'permissão Incluir
                Permitido = True
            Case "Alterar"
                'permissão Alterar
                Permitido = True
            Case "Excluir"
                'permissão Excluir
                Permitido = True
            ' A caller must pass exactly "Impremir" to get True here; any other spelling falls to
            ' Case Else and throws.
            Case "Impremir"
                'permissão Impremir
                Permitido = True
            Case Else
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo + " procure o suporte técnico"}")
        End Select
        Return Permitido

    End Function

End Class
