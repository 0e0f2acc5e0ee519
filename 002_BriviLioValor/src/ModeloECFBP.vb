''' <summary>
''' Business layer for ECF model records: it loads them into ModeloECFBO objects and saves, inserts,
''' updates and deletes them, checking a permission before each operation. Every method works
''' through one BancoDeDados held in _BDados, which is built for a system module or passed in,
''' handed to the IModeloECFDAL from FabricaDeDados for reads, and attached to each ModeloECFBO
''' through its constructor or DefinirBDados. Public methods open the connection themselves and
''' close it in Finally. The Friend _consultar and _obter expect the caller to have opened it
''' already. Batch saves and deletes close the connection after the permission check and reopen it
''' inside a RequiresNew TransactionScope, so the whole batch commits or is abandoned together.
''' </summary>
Public Class ModeloECFBP

    ''' <summary>
    ''' Shared by all methods and handed to every ModeloECFBO this class creates or saves, so the
    ''' objects and this class use the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read only by the permission check, which resolves the user through Contexto with it.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' The parameterless constructor always throws, so an instance can only be built with a
        ' module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ModeloECFBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets a BancoDeDados for that same module with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing, and any later method
        ' that touches BDados would then fail.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
            Case Comum.Enumerador.ModuloSistema.FrenteCaixa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FrenteCaixa, "")
            Case Comum.Enumerador.ModuloSistema.TabelaCompartilada
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TabelaCompartilada, "")
            Case Comum.Enumerador.ModuloSistema.NFCE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCE, "")

            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")

            Case Comum.Enumerador.ModuloSistema.T1
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T1, "")

            Case Comum.Enumerador.ModuloSistema.Ferragens

                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ferragens, "")
            Case Comum.Enumerador.ModuloSistema.Conferencia

                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Conferencia, "")
            Case Comum.Enumerador.ModuloSistema.MDFe

                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Comum.Enumerador.ModuloSistema.Produtos

                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Produtos, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of making a new one, so this class can run
    ''' on a connection another business object has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Comando Banco de Dados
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

    ''' <summary>
    ''' Consulta de ModeloECF
    ''' </summary>
    Public Function Consultar(Optional CdModeloECF As Integer = 0) As List(Of ModeloECFBO)
        Dim ModeloECFDAL As IModeloECFDAL
        ModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL
        Dim drModeloECF As Common.DbDataReader = Nothing
        Dim ListaModeloECFBO As New List(Of ModeloECFBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            'Verifica se o usuário tem permissão para Consultar
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' CdModeloECF is passed straight to the DAL, including the default 0. The rows that
            ' come back depend on the DAL query.
            drModeloECF = ModeloECFDAL._consultar(BDados, CdModeloECF)
            Do While drModeloECF.Read

                'retorna o objeto
                Dim ModeloECFBO As New ModeloECFBO(BDados)
                With ModeloECFBO
                    ' Each column is checked for DBNull and gets a default instead: 0 for the code
                    ' and checksum, an empty string for the description, and False for the
                    ' synchronized flag. A row with only Cd_ModeloECF filled therefore gives a BO
                    ' with DsModeloECF "" and NoCheckSum 0.
                    If Not drModeloECF.Item("Cd_ModeloECF") Is System.DBNull.Value Then
                        .CdModeloECF = drModeloECF.Item("Cd_ModeloECF")
                    Else
                        .CdModeloECF = 0
                    End If
                    If Not drModeloECF.Item("Ds_ModeloECF") Is System.DBNull.Value Then
                        .DsModeloECF = drModeloECF.Item("Ds_ModeloECF")
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not drModeloECF.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = drModeloECF.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drModeloECF.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = drModeloECF.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' A query with no rows returns an empty list, not Nothing.
                ListaModeloECFBO.Add(ModeloECFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed before the reader. Both steps run whether the loop finished
            ' or threw.
            BDados.FecharConexao()
            If Not drModeloECF Is Nothing Then
                drModeloECF.Close()
            End If
        End Try
        Return ListaModeloECFBO

    End Function
    Public Function Obter(ByRef CdModeloECF As Integer) As ModeloECFBO
        'validando campos obrigatórios
        If CdModeloECF = 0 Then
            Throw New Exception("Erro na consulta da ModeloECF, não foi informado o código para pesquisa")
        End If

        Dim ModeloECFDAL As IModeloECFDAL
        ModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL
        Dim drModeloECF As Common.DbDataReader = Nothing
        Dim ModeloECFBO As ModeloECFBO = Nothing
        Try

            BDados.AbrirConexao()

            'Verifica se o usuário tem permissão para Consultar
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drModeloECF = ModeloECFDAL._obter(BDados, CdModeloECF)

            ' Only the first row is read. If there is none, ModeloECFBO stays Nothing and the
            ' caller gets Nothing, not an exception.
            If drModeloECF.Read Then

                'retorna o objeto
                ModeloECFBO = New ModeloECFBO(BDados)
                With ModeloECFBO
                    If Not drModeloECF.Item("Cd_ModeloECF") Is System.DBNull.Value Then
                        .CdModeloECF = drModeloECF.Item("Cd_ModeloECF")
                    Else
                        .CdModeloECF = 0
                    End If
                    If Not drModeloECF.Item("Ds_ModeloECF") Is System.DBNull.Value Then
                        .DsModeloECF = drModeloECF.Item("Ds_ModeloECF")
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not drModeloECF.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = drModeloECF.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drModeloECF.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = drModeloECF.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drModeloECF Is Nothing Then
                drModeloECF.Close()
            End If
        End Try
        Return ModeloECFBO
    End Function
    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection. It is meant for
    ''' callers inside this assembly that already hold BDados open, for example inside their own
    ''' transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdModeloECF As Integer = 0) As List(Of ModeloECFBO)
        Dim ModeloECFDAL As IModeloECFDAL
        ModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL
        Dim drModeloECF As Common.DbDataReader = Nothing
        Dim ListaModeloECFBO As New List(Of ModeloECFBO)
        Try

            'Verifica se o usuário tem permissão para Consultar
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drModeloECF = ModeloECFDAL._consultar(BDados, CdModeloECF)
            Do While drModeloECF.Read

                'retorna o objeto
                Dim ModeloECFBO As New ModeloECFBO(BDados)
                With ModeloECFBO
                    If Not drModeloECF.Item("Cd_ModeloECF") Is System.DBNull.Value Then
                        .CdModeloECF = drModeloECF.Item("Cd_ModeloECF")
                    Else
                        .CdModeloECF = 0
                    End If
                    If Not drModeloECF.Item("Ds_ModeloECF") Is System.DBNull.Value Then
                        .DsModeloECF = drModeloECF.Item("Ds_ModeloECF")
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not drModeloECF.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = drModeloECF.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drModeloECF.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = drModeloECF.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaModeloECFBO.Add(ModeloECFBO)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays as the caller left it.
            If Not drModeloECF Is Nothing Then
                drModeloECF.Close()
            End If
        End Try
        Return ListaModeloECFBO

    End Function

    ''' <summary>
    ''' Same as Obter without connection handling: the caller must have BDados open, and the
    ''' zero-code check still comes first.
    ''' </summary>
    Friend Function _obter(ByRef CdModeloECF As Integer) As ModeloECFBO
        'validando campos obrigatórios
        If CdModeloECF = 0 Then
            Throw New Exception("Erro na consulta da ModeloECF, não foi informado o código para pesquisa")
        End If

        Dim ModeloECFDAL As IModeloECFDAL
        ModeloECFDAL = FabricaDeDados.FabricarModeloECFDAL
        Dim drModeloECF As Common.DbDataReader = Nothing
        Dim ModeloECFBO As ModeloECFBO = Nothing
        Try

            'Verifica se o usuário tem permissão para Consultar
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drModeloECF = ModeloECFDAL._obter(BDados, CdModeloECF)

            If drModeloECF.Read Then

                'retorna o objeto
                ModeloECFBO = New ModeloECFBO(BDados)
                With ModeloECFBO
                    If Not drModeloECF.Item("Cd_ModeloECF") Is System.DBNull.Value Then
                        .CdModeloECF = drModeloECF.Item("Cd_ModeloECF")
                    Else
                        .CdModeloECF = 0
                    End If
                    If Not drModeloECF.Item("Ds_ModeloECF") Is System.DBNull.Value Then
                        .DsModeloECF = drModeloECF.Item("Ds_ModeloECF")
                    Else
                        .DsModeloECF = String.Empty
                    End If
                    If Not drModeloECF.Item("Ic_Sincronizado") Is System.DBNull.Value Then
                        .IcSincronizado = drModeloECF.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drModeloECF.Item("No_CheckSum") Is System.DBNull.Value Then
                        .NoCheckSum = drModeloECF.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing only the reader leaves the caller's connection and any transaction around it
            ' untouched.
            If Not drModeloECF Is Nothing Then
                drModeloECF.Close()
            End If
        End Try
        Return ModeloECFBO
    End Function

    Public Event AndamentoModeloECF(ByVal DsAndamento As String)
    ''' <summary>
    ''' Salva uma Coleção de ModeloECF
    ''' </summary>
    Public Sub Salvar(ByRef ModeloECFBO As List(Of ModeloECFBO))

        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Alterar
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection used for the permission check is closed so that it can be opened
            ' again after the TransactionScope exists, inside the new ambient transaction.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller is already inside
            ' one. This batch commits or rolls back on its own.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Only items whose FoiAtualizado is True are written. With three items where two
                ' are marked updated, _salvar runs twice, and both writes are committed together.
                For Each item As ModeloECFBO In ModeloECFBO
                    If item.FoiAtualizado Then
                        ' Each item is pointed at this class's BancoDeDados before saving, so its
                        ' write goes through the connection opened inside the scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar returned normally. An exception skips
                ' it, and disposing the scope then abandons all writes in the batch.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, closing the connection whether the batch
            ' committed or not.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva uma ModeloECF
    ''' </summary>
    Public Sub Salvar(ByRef ModeloECFBO As ModeloECFBO)

        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Alterar
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            ' The single-object overload uses the same close-and-reopen pattern and a RequiresNew
            ' scope.
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ModeloECFBO.DefinirBDados(BDados)
                ' Unlike the list overload, this always saves and does not look at FoiAtualizado.
                ModeloECFBO._salvar()

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Cria uma nova instância de ModeloECF
    ''' </summary>
    Public Function Novo() As ModeloECFBO
        Try

            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Alterar
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Finally still closes the connection after this Return is evaluated. The returned BO
            ' holds BDados with the connection closed, and later calls reopen it.
            Return New ModeloECFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Salva uma nova instância de ModeloECFVO
    ''' </summary>

    Public Function Incluir(ByRef ModeloECF As ModeloECFBO) As Integer
        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Incluir
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Insert runs on the plain connection with no TransactionScope here. The Integer
            ' returned is whatever _incluir produces.
            ModeloECF.DefinirBDados(BDados)

            Return ModeloECF._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Salva a instância de ModeloECFVO informada com valores alterados
    ''' </summary>
    Public Sub Alterar(ByRef ModeloECF As ModeloECFBO)
        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Alterar
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ModeloECF.DefinirBDados(BDados)
            ' Like Incluir, the update runs without a TransactionScope of its own, so any ambient
            ' transaction from the caller applies unchanged.
            ModeloECF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Exclui Vários ModeloECF
    ''' </summary>
    Public Sub Excluir(ByRef ModeloECFBO As List(Of ModeloECFBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Excluir
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Every item in the list is deleted; there is no FoiAtualizado filter here. If one
                ' _excluir throws, Complete is skipped and none of the deletes in the batch are
                ' kept.
                For Each item As ModeloECFBO In ModeloECFBO
                    item.DefinirBDados(BDados)
                    item._excluir()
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
    ''' Exclui a instância de ModeloECFVO informada
    ''' </summary>
    Public Sub Excluir(ByRef ModeloECFBO As ModeloECFBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            'Verifica se o usuário tem permissão para Excluir
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using ts As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' A single delete still gets its own RequiresNew scope, so it commits apart from
                ' any transaction the caller has open.
                ModeloECFBO.DefinirBDados(BDados)
                ModeloECFBO._excluir()

                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim IcAcessoPermitido As Boolean = False
        ' The user is loaded through BDados before the method name is examined, so the connection
        ' must already be open. The public methods open it first, and the Friend ones rely on
        ' their caller.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" return True. Any other text,
        ' such as "Imprimir" spelled differently, throws ErroGenericoException instead of
        ' returning False.
        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Impremir"
                IcAcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return IcAcessoPermitido
    End Function


End Class
