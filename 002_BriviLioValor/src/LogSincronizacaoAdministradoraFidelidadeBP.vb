' Loads and saves synchronization log records for the loyalty administrator module. Reads go
' through a data-access object from FabricaDeDados, and each reader row is copied into a
' LogSincronizacaoAdministradoraFidelidadeBO. Writes are handed to the BO's own _salvar, _incluir,
' _alterar or _excluir after the BO is given this instance's BancoDeDados. Public methods open the
' connection, run _acessoPermitido and close the connection in Finally. The Friend _consultar and
' _obter leave the connection alone, so their caller must have opened it. Batch save and delete
' close the connection after the permission check and reopen it inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions
''' -----------------------------------------------------------------------------
''' Project	 : BriviLio.Valor
''' Class	 : BP.BriviLio.Valor.LogSincronizacaoAdministradoraFidelidadeBP
''' -----------------------------------------------------------------------------
''' <summary>
'''		Processos da Classe de LogSincronizacaoAdministradoraFidelidade
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class LogSincronizacaoAdministradoraFidelidadeBP
    '--------------------------------------------------------------------------------
    '-- Variaveis Membro
    '--------------------------------------------------------------------------------
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to the constructors; _acessoPermitido passes it, through the usuarioVO property,
    ''' to Contexto._obterUsuario together with BDados.
    ''' </summary>
    Private _usuarioVO As UsuarioVO


    '--------------------------------------------------------------------------------
    '-- Construtores
    '--------------------------------------------------------------------------------
    Public Sub New()
        ' The parameterless constructor always throws, so every instance must be built with a
        ' module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogSincronizacaoAdministradoraFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own new BancoDeDados, created with an empty string as the second
    ''' argument. A module value not listed in the Select leaves _BDados as Nothing, and every later
    ''' method dereferences BDados.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Compromisso : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compromisso, "")
            Case Enumerador.ModuloSistema.Compra : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compra, "")
            Case Enumerador.ModuloSistema.Caixa : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa, "")
            Case Enumerador.ModuloSistema.Academico : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Academico, "")
            Case Enumerador.ModuloSistema.Faturamento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Fiscal : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Software : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Software, "")
            Case Enumerador.ModuloSistema.Administrador : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Administrador, "")
            Case Enumerador.ModuloSistema.Parceiro : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Parceiro, "")
            Case Enumerador.ModuloSistema.AdministradoraFidelidade : _BDados = New BancoDeDados(Enumerador.ModuloSistema.AdministradoraFidelidade, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares a BancoDeDados that another class already holds instead of creating one. This is how
    ''' code in the same assembly can use _consultar and _obter, which expect the connection to be
    ''' open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    '--------------------------------------------------------------------------------
    '-- Propriedades
    '--------------------------------------------------------------------------------
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    '--------------------------------------------------------------------------------
    '-- Eventos
    '--------------------------------------------------------------------------------
    Public Event AndamentoLogSincronizacaoAdministradoraFidelidade(ByVal DsAndamento As String)

    '--------------------------------------------------------------------------------
    '-- Metodos
    '--------------------------------------------------------------------------------

    Public Function Consultar(Optional ByVal IdSincronizacaoAdministradoraFidelidade As Integer = 0) As List(Of LogSincronizacaoAdministradoraFidelidadeBO)
        ' Returns every row the data-access _consultar yields for the given id. The default 0 is
        ' passed through unchanged, and its meaning is decided by the data-access layer.
        Dim LogSincronizacaoAdministradoraFidelidadeDAL As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()
        Dim Reader As Common.DbDataReader = Nothing
        Dim LogSincronizacaoAdministradoraFidelidadeListaVO As New List(Of LogSincronizacaoAdministradoraFidelidadeBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' up the user with this same BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = LogSincronizacaoAdministradoraFidelidadeDAL._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)

            Do While Reader.Read()
                ' Each BO is built with this instance's BDados, so later writes on it use the same
                ' database object.
                Dim LogSincronizacaoBO As New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
                With LogSincronizacaoBO
                    ' Null columns become neutral values rather than Nothing. A NULL Ds_Chave
                    ' becomes "", a NULL Hr_Sincronizacao becomes Date.MinValue, and a NULL
                    ' No_CheckSum becomes 0. Callers therefore cannot tell a NULL from a stored
                    ' empty string, minimum date or zero.
                    If Reader.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = ""
                    Else
                        .DsChave = Reader.Item("Ds_Chave")
                    End If
                    If Reader.Item("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Date.MinValue
                    Else
                        .HrSincronizacao = Reader.Item("Hr_Sincronizacao")
                    End If
                    If Reader.Item("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        ' Nothing assigned to a numeric property yields 0, so a NULL id reads the
                        ' same as id 0.
                        .IdSincronizacaoAdministradoraFidelidade = Nothing
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = Reader.Item("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If Reader.Item("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = ""
                    Else
                        .NmTabela = Reader.Item("Nm_Tabela")
                    End If
                    If Reader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = Reader.Item("No_CheckSum")
                    End If
                End With

                LogSincronizacaoAdministradoraFidelidadeListaVO.Add(LogSincronizacaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success, on a denied permission and on a reader failure, so the
            ' connection is always closed. The reader is closed only when the data-access call
            ' actually returned one.
            BDados.FecharConexao()

            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        ' When no rows match, the result is an empty list, not Nothing.
        Return LogSincronizacaoAdministradoraFidelidadeListaVO
    End Function

    Public Function Obter(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As LogSincronizacaoAdministradoraFidelidadeBO
        ' For an Integer, comparing with Nothing is the same as comparing with 0. Obter(0)
        ' therefore throws here before any connection is opened.
        If IdSincronizacaoAdministradoraFidelidade = Nothing Then
            Throw New System.Exception("Erro na consulta da LogSincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim LogSincronizacaoAdministradoraFidelidadeDAL As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()
        ' Although it has no initializer, the local still starts as Nothing. The IsNot Nothing
        ' test in Finally holds when the permission check throws before the reader is assigned.
        Dim Reader As Common.DbDataReader

        Dim LogSincronizacaoAdministradoraFidelidadeListaVO As LogSincronizacaoAdministradoraFidelidadeBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = LogSincronizacaoAdministradoraFidelidadeDAL._obter(BDados, IdSincronizacaoAdministradoraFidelidade)

            ' Only the first row is read; any further rows returned for the id are ignored.
            If Reader.Read() Then
                Dim LogSincronizacaoBO As New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
                With LogSincronizacaoBO
                    If Reader.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = ""
                    Else
                        .DsChave = Reader.Item("Ds_Chave")
                    End If
                    If Reader.Item("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Date.MinValue
                    Else
                        .HrSincronizacao = Reader.Item("Hr_Sincronizacao")
                    End If
                    If Reader.Item("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = Nothing
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = Reader.Item("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If Reader.Item("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = ""
                    Else
                        .NmTabela = Reader.Item("Nm_Tabela")
                    End If
                    If Reader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = Reader.Item("No_CheckSum")
                    End If
                End With

                LogSincronizacaoAdministradoraFidelidadeListaVO = LogSincronizacaoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()

            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        ' Returns Nothing when the id matches no row.
        Return LogSincronizacaoAdministradoraFidelidadeListaVO
    End Function
    '--------------------------------------------------------------------------------
    ' Métodos Chamados por BO
    '--------------------------------------------------------------------------------
    Friend Overloads Function _consultar(Optional ByVal IdSincronizacaoAdministradoraFidelidade As Integer = 0) As List(Of LogSincronizacaoAdministradoraFidelidadeBO)
        ' Same mapping as Consultar, but this method never opens or closes BDados. The caller must
        ' have opened it, for example an instance built with the Friend constructor over a shared
        ' connection. The permission check still runs.
        Dim LogSincronizacaoAdministradoraFidelidadeDAL As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()
        Dim Reader As Common.DbDataReader = Nothing
        Dim LogSincronizacaoAdministradoraFidelidadeListaVO As New List(Of LogSincronizacaoAdministradoraFidelidadeBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = LogSincronizacaoAdministradoraFidelidadeDAL._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)

            Do While Reader.Read()
                Dim LogSincronizacaoBO As New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
                With LogSincronizacaoBO
                    If Reader.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = ""
                    Else
                        .DsChave = Reader.Item("Ds_Chave")
                    End If
                    If Reader.Item("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Date.MinValue
                    Else
                        .HrSincronizacao = Reader.Item("Hr_Sincronizacao")
                    End If
                    If Reader.Item("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = Nothing
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = Reader.Item("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If Reader.Item("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = ""
                    Else
                        .NmTabela = Reader.Item("Nm_Tabela")
                    End If
                    If Reader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = Reader.Item("No_CheckSum")
                    End If
                End With

                LogSincronizacaoAdministradoraFidelidadeListaVO.Add(LogSincronizacaoBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return LogSincronizacaoAdministradoraFidelidadeListaVO
    End Function

    Friend Overloads Function _obter(ByRef IdSincronizacaoAdministradoraFidelidade As Integer) As LogSincronizacaoAdministradoraFidelidadeBO
        ' As in Obter, id 0 equals Nothing and is rejected before any query runs.
        If IdSincronizacaoAdministradoraFidelidade = Nothing Then
            Throw New System.Exception("Erro na consulta da LogSincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim LogSincronizacaoAdministradoraFidelidadeDAL As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()
        Dim Reader As Common.DbDataReader

        Dim LogSincronizacaoAdministradoraFidelidadeListaVO As LogSincronizacaoAdministradoraFidelidadeBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = LogSincronizacaoAdministradoraFidelidadeDAL._obter(BDados, IdSincronizacaoAdministradoraFidelidade)

            If Reader.Read() Then
                Dim LogSincronizacaoBO As New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
                With LogSincronizacaoBO
                    If Reader.Item("Ds_Chave") Is DBNull.Value Then
                        .DsChave = ""
                    Else
                        .DsChave = Reader.Item("Ds_Chave")
                    End If
                    If Reader.Item("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = Date.MinValue
                    Else
                        .HrSincronizacao = Reader.Item("Hr_Sincronizacao")
                    End If
                    If Reader.Item("Id_SincronizacaoAdministradoraFidelidade") Is DBNull.Value Then
                        .IdSincronizacaoAdministradoraFidelidade = Nothing
                    Else
                        .IdSincronizacaoAdministradoraFidelidade = Reader.Item("Id_SincronizacaoAdministradoraFidelidade")
                    End If
                    If Reader.Item("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = ""
                    Else
                        .NmTabela = Reader.Item("Nm_Tabela")
                    End If
                    If Reader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = Reader.Item("No_CheckSum")
                    End If
                End With

                LogSincronizacaoAdministradoraFidelidadeListaVO = LogSincronizacaoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is not closed here, so the caller keeps control of it.
            If Reader IsNot Nothing Then
                Reader.Close()
            End If
        End Try

        Return LogSincronizacaoAdministradoraFidelidadeListaVO
    End Function

    ''' <summary>
    ''' Only items whose FoiAtualizado is True are written; unchanged items are skipped. An empty
    ''' list completes the scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef LogSincronizacaoAdministradoraFidelidadeBO As List(Of LogSincronizacaoAdministradoraFidelidadeBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed after the check and reopened inside the scope, so the
            ' saving work happens after the TransactionScope is created.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one. These writes do not commit or roll back with the caller's transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _LogSincronizacaoAdministradoraFidelidade As LogSincronizacaoAdministradoraFidelidadeBO In LogSincronizacaoAdministradoraFidelidadeBO
                    If _LogSincronizacaoAdministradoraFidelidade.FoiAtualizado Then
                        ' Each BO is pointed at this instance's BancoDeDados before _salvar, so
                        ' every item uses the connection opened inside the scope.
                        _LogSincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
                        _LogSincronizacaoAdministradoraFidelidade._salvar()
                    End If
                Next

                ' Complete is reached only after every selected item has saved. An exception skips
                ' it, and the scope is disposed at End Using without being completed, so the
                ' transaction is not committed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope is disposed and closes the connection reopened inside it,
            ' whether saving succeeded or failed.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not test FoiAtualizado; the BO is always passed to
    ''' _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                LogSincronizacaoAdministradoraFidelidadeBO.DefinirBDados(BDados)
                LogSincronizacaoAdministradoraFidelidadeBO._salvar()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Return inside Try still runs Finally, so the connection is closed before the caller receives
    ''' the new BO. The BO holds the BancoDeDados but no open connection.
    ''' </summary>
    Public Function Novo() As LogSincronizacaoAdministradoraFidelidadeBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs with no TransactionScope and returns whatever integer the BO's _incluir produces.
    ''' </summary>
    Public Overloads Function Incluir(ByRef LogSincronizacaoAdministradoraFidelidade As LogSincronizacaoAdministradoraFidelidadeBO) As Integer
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            LogSincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
            Return LogSincronizacaoAdministradoraFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, runs on the plain connection with no TransactionScope.
    ''' </summary>
    Public Overloads Sub Alterar(ByRef LogSincronizacaoAdministradoraFidelidade As LogSincronizacaoAdministradoraFidelidadeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            LogSincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
            LogSincronizacaoAdministradoraFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, whether or not it was changed. All deletions share one
    ''' RequiresNew transaction, which is completed only after the last item.
    ''' </summary>
    Public Sub Excluir(ByRef LogSincronizacaoAdministradoraFidelidadeBO As List(Of LogSincronizacaoAdministradoraFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _LogSincronizacaoAdministradoraFidelidade As LogSincronizacaoAdministradoraFidelidadeBO In LogSincronizacaoAdministradoraFidelidadeBO
                    _LogSincronizacaoAdministradoraFidelidade.DefinirBDados(BDados)
                    _LogSincronizacaoAdministradoraFidelidade._excluir()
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
    ''' Single-item form of Excluir; it still wraps the deletion in its own RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                LogSincronizacaoAdministradoraFidelidadeBO.DefinirBDados(BDados)
                LogSincronizacaoAdministradoraFidelidadeBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the user through Contexto._obterUsuario with the current BDados, then decides by
    ''' method name. The five names Consultar, Incluir, Alterar, Excluir and Imprimir all return
    ''' True. Any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim icPermitido As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : icPermitido = True
            Case "Incluir" : icPermitido = True
            Case "Alterar" : icPermitido = True
            Case "Excluir" : icPermitido = True
            Case "Imprimir" : icPermitido = True
            Case Else
                ' The text placed in {0} is the method name plus the support note. For example,
                ' "Listar" gives "O usuário não tem permissão para modulo  : Listar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only for the five listed names, so the value returned is always True.
        Return icPermitido
    End Function
End Class
