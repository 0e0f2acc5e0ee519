' Business-layer operations for neighbourhood records: listing with filters, fetching by code or
' by city and name, creating, inserting, updating, saving and deleting, each gated by a permission
' check. Each public data operation opens the shared BancoDeDados connection, runs
' _acessoPermitido, then hands the work either to an IBairroDAL built by FabricaDeDados (reads) or
' to the BairroBO's own persistence methods (writes), and closes the connection in Finally. Reader
' rows become BairroBO objects bound to the same BancoDeDados, with database nulls replaced by
' zero, False or an empty string. The Friend _consultar and _obter read without opening or closing
' the connection, so their caller must open it first. Salvar and Excluir run their writes inside a
' new TransactionScope, so the writes commit together or not at all.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class BairroBP
    ''' <summary>
    ''' Single database handle for this instance; it is passed to the DAL, to the permission lookup
    ''' and to every BairroBO created or saved here, so they all work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity that _acessoPermitido passes to Contexto._obterUsuario on each permission
    ''' check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Event AndamentoBairro(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance cannot exist without a module and therefore without a
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe BairroBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module, with an empty second argument. A value that
    ''' matches none of the listed cases leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema,
                     ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Assistencia
                _BDados = New BancoDeDados(ModuloSistema.Assistencia, "")
            Case ModuloSistema.Licenca
                _BDados = New BancoDeDados(ModuloSistema.Licenca, "")
            Case ModuloSistema.ControleDeArquivos
                _BDados = New BancoDeDados(ModuloSistema.ControleDeArquivos, "")
            Case ModuloSistema.Seguranca
                _BDados = New BancoDeDados(ModuloSistema.Seguranca, "")
            Case ModuloSistema.Contabil
                _BDados = New BancoDeDados(ModuloSistema.Contabil, "")
            Case ModuloSistema.Folha
                _BDados = New BancoDeDados(ModuloSistema.Folha, "")
            Case ModuloSistema.Acesso
                _BDados = New BancoDeDados(ModuloSistema.Acesso, "")
            Case ModuloSistema.Patrimonio
                _BDados = New BancoDeDados(ModuloSistema.Patrimonio, "")
            Case ModuloSistema.Protocolo
                _BDados = New BancoDeDados(ModuloSistema.Protocolo, "")
            Case ModuloSistema.Vendas
                _BDados = New BancoDeDados(ModuloSistema.Vendas, "")
            Case ModuloSistema.WebSite
                _BDados = New BancoDeDados(ModuloSistema.WebSite, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets code in the same assembly reuse an existing BancoDeDados instead of creating a new one,
    ''' which is what the Friend _consultar and _obter expect, since they run on a connection the
    ''' caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the same instance held in _BDados, not a copy, so opening or closing through it
    ''' affects every object sharing it.
    ''' </summary>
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

    ''' <summary>
    ''' Returns every row the DAL yields for the given filters as a new BairroBO; with no rows the
    ''' list is empty rather than Nothing. The filter values are passed to the DAL unchanged.
    ''' </summary>
    Public Function Consultar(Optional CdBairro As Integer = 0,
                             Optional NmBairro As String = "",
                             Optional CdCidade As Integer = 0,
                             Optional NmCidade As String = "") As List(Of BairroBO)

        Dim BairroDAL As IBairroDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ListaRetorno As New List(Of BairroBO)
        BairroDAL = FabricaDeDados.FabricarBairroDAL()

        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is produced over the connection opened above, so it must be read fully
            ' before Finally closes that connection.
            Reader = BairroDAL._consultar(Me.BDados,
                                          CdBairro,
                                          NmBairro,
                                          CdCidade,
                                          NmCidade)

            Do While Reader.Read

                ' Each object receives BDados so later saves or deletes through it use this
                ' connection.
                Dim Bairro As New BairroBO(Me.BDados)

                With Bairro

                    ' Nulls are mapped to defaults in every column: 0 for codes and checksum,
                    ' False for the sync flag, String.Empty for names. A row with a null Cd_Bairro
                    ' therefore comes back with CdBairro = 0.
                    If Reader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Reader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Reader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Reader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaRetorno.Add(Bairro)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is closed even when the permission
            ' check or the DAL throws.
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaRetorno
    End Function

    ''' <summary>
    ''' Returns the first row found for the code, or Nothing when there is none.
    ''' </summary>
    Public Function Obter(ByRef CdBairro As Int32) As BairroBO

        Dim BairroDAL As IBairroDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim BairroRetorno As BairroBO = Nothing
        ' Zero is rejected before any connection is opened, so no DAL call or permission check
        ' happens for it.
        If CdBairro = 0 Then
            Throw New Exception("Erro na consulta da Bairro, não foi informado o código para pesquisa")
        End If

        BairroDAL = FabricaDeDados.FabricarBairroDAL()

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = BairroDAL._obter(Me.BDados,
                                       CdBairro)

            ' Only one Read is done; any further rows the reader holds are ignored.
            If Reader.Read Then
                Dim Bairro As New BairroBO(Me.BDados)
                With Bairro

                    If Reader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Reader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Reader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Reader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                BairroRetorno = Bairro
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return BairroRetorno
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao: the caller owns the
    ''' connection and must have it open, and it stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdBairro As Integer = 0,
                             Optional NmBairro As String = "",
                             Optional CdCidade As Integer = 0,
                             Optional NmCidade As String = "") As List(Of BairroBO)

        Dim BairroDAL As IBairroDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim ListaRetorno As New List(Of BairroBO)
        BairroDAL = FabricaDeDados.FabricarBairroDAL()

        Try

            ' The permission lookup also uses BDados, so it too depends on the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = BairroDAL._consultar(Me.BDados,
                                          CdBairro,
                                          NmBairro,
                                          CdCidade,
                                          NmCidade)

            Do While Reader.Read

                Dim Bairro As New BairroBO(Me.BDados)

                With Bairro

                    If Reader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Reader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Reader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Reader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaRetorno.Add(Bairro)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection is left as the caller had it.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return ListaRetorno

    End Function

    ''' <summary>
    ''' Same as Obter but on the caller's open connection, which it neither opens nor closes; zero
    ''' still throws before any work.
    ''' </summary>
    Friend Function _obter(ByRef CdBairro As Int32) As BairroBO

        Dim BairroDAL As IBairroDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim BairroRetorno As BairroBO = Nothing
        If CdBairro = 0 Then
            Throw New Exception("Erro na consulta da Bairro, não foi informado o código para pesquisa")
        End If

        BairroDAL = FabricaDeDados.FabricarBairroDAL()

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = BairroDAL._obter(Me.BDados,
                                       CdBairro)

            ' Returns Nothing when no row matches; only the first row is mapped.
            If Reader.Read Then
                Dim Bairro As New BairroBO(Me.BDados)
                With Bairro

                    If Reader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Reader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Reader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Reader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                BairroRetorno = Bairro
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        Return BairroRetorno
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; the rest are skipped without touching the
    ''' database.
    ''' </summary>
    Public Sub Salvar(ByRef BairroBO As List(Of BairroBO))

        Try

            ' Opened only for the permission check, then closed again so the connection can be
            ' reopened inside the transaction scope below.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            'Cria o escopo da transação.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' Opening the connection inside the scope places its work in the new ambient
                ' transaction; an already open connection would not join it.
                Me.BDados.AbrirConexao()

                For Each Bairro As BairroBO In BairroBO
                    If Bairro.FoiAtualizado Then
                        ' Binds each item to this instance's connection before _salvar, so every
                        ' write goes through the transaction opened above.
                        Bairro.DefinirBDados(Me.BDados)
                        Bairro._salvar()
                    End If
                Next Bairro

                ' Reached only if every _salvar returned; if any throws, Complete is skipped and
                ' disposing the scope rolls back the writes already made in this loop.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection reopened
            ' inside it.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Saves the object whether or not it has been changed, unlike the list overload, which checks
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef BairroBO As BairroBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            'Cria o escopo da transação.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' The object is rebound to this instance's connection, replacing any BancoDeDados
                ' it held.
                BairroBO.DefinirBDados(Me.BDados)
                BairroBO._salvar()

                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Incluir permission and returns an unsaved BairroBO bound to BDados.
    ''' </summary>
    Public Function Novo() As BairroBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The return value is computed before Finally runs, so the caller receives an object
            ' whose shared connection has just been closed; later calls on it must open the
            ' connection again.
            Return New BairroBO(Me.BDados)
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the Int32 produced by _incluir. Unlike Salvar, no TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef Bairro As BairroBO) As Int32
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            Bairro.DefinirBDados(Me.BDados)
            Return Bairro._incluir()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Sub Alterar(ByRef Bairro As BairroBO)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Runs on the connection opened above, outside any transaction created here.
            Bairro.DefinirBDados(Me.BDados)
            Bairro._alterar()
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado check, as one transaction: if any
    ''' _excluir throws, Complete is skipped and all deletions in the loop are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef BairroBO As List(Of BairroBO),
                       Optional IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the permission check so that it is reopened inside the transaction
            ' scope and joins it.
            Me.BDados.FecharConexao()

            'Cria o escopo da transação.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each Bairro As BairroBO In BairroBO

                    Bairro.DefinirBDados(Me.BDados)
                    Bairro._excluir()

                Next

                ' Marks the scope to commit; the commit happens when the Using block disposes it.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the list overload above, with the same close-then-reopen order around
    ''' the transaction scope.
    ''' </summary>
    Public Sub Excluir(ByRef BairroBO As BairroBO,
                      Optional IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            'Cria o escopo da transação.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                BairroBO.DefinirBDados(Me.BDados)
                BairroBO._excluir()

                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw (ex)
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the user through Contexto._obterUsuario, then decides by method name: each of the
    ''' five listed names gives True, and any other string throws, so the function never returns
    ''' False. For example "Alterar" gives True, while "Listar" throws with a message ending "Listar
    ''' procure o suporte técnico".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False

        ' Runs before the Select, so the lookup happens for every name, including ones that then
        ' throw; it needs BDados to be open.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO,
                                                            Me.BDados)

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
            ' Unknown method names are reported as an error rather than as a plain denial.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function

    ''' <summary>
    ''' Finds a neighbourhood by city code and name by calling the DAL query with CdBairro 0 and an
    ''' empty city name, returning the first matching row or Nothing.
    ''' </summary>
    Public Function ObterBairro(ByRef CdCidade As Int32, ByRef NmBairro As String) As BairroBO

        Dim BairroDAL As IBairroDAL
        Dim Reader As Data.Common.DbDataReader = Nothing
        Dim BairroRetorno As BairroBO = Nothing

        ' In Visual Basic a Nothing string equals String.Empty, so a Nothing name also throws
        ' here, before any connection is opened.
        If CdCidade = 0 OrElse NmBairro = String.Empty Then
            Throw New Exception("Erro na consulta da Bairro, não foi informado o código para pesquisa")
        End If

        BairroDAL = FabricaDeDados.FabricarBairroDAL()

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL may return more than one row for the city and name; only the first one is
            ' used below.
            Reader = BairroDAL._consultar(Me.BDados, 0, NmBairro, CdCidade, "")

            If Reader.Read Then
                Dim Bairro As New BairroBO(Me.BDados)
                With Bairro

                    If Reader("Cd_Bairro") IsNot DBNull.Value Then
                        .CdBairro = Reader("Cd_Bairro")
                    Else
                        .CdBairro = 0
                    End If

                    If Reader("Cd_Cidade") IsNot DBNull.Value Then
                        .CdCidade = Reader("Cd_Cidade")
                    Else
                        .CdCidade = 0
                    End If

                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Reader("Nm_Bairro") IsNot DBNull.Value Then
                        .NmBairro = Reader("Nm_Bairro")
                    Else
                        .NmBairro = String.Empty
                    End If

                    If Reader("Nm_Cidade") IsNot DBNull.Value Then
                        .NmCidade = Reader("Nm_Cidade")
                    Else
                        .NmCidade = String.Empty
                    End If

                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                BairroRetorno = Bairro
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try

        ' Nothing when no row matched; the connection and reader are already closed by Finally.
        Return BairroRetorno
    End Function

End Class
