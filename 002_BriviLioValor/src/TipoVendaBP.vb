' Business process for sale types (TipoVenda). It ties one BancoDeDados connection object to a
' user and offers query, fetch, create, save and delete operations on TipoVendaBO objects. Each
' public operation opens BDados and runs _acessoPermitido. It then hands the data work to an
' ITipoVendaDAL from FabricaDeDados, or to the BO's own _salvar, _incluir, _alterar or _excluir,
' and closes BDados in Finally. The Friend _consultar and _obter variants never open or close the
' connection, so they need a caller that already holds BDados open. Both Salvar overloads and both
' Excluir overloads do their writes inside a new TransactionScope.
Imports FirebirdSql.Data.FirebirdClient

Public Class TipoVendaBP

#Region " Atributos "
    ''' <summary>
    ''' Connection wrapper shared by every operation here. Each TipoVendaBO gets it through its
    ''' constructor or DefinirBDados, so the BP and its BOs work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given to Contexto._obterUsuario on every permission check in _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
#End Region

#Region " Construtores "
    ''' <summary>
    ''' Instancia um novo Business Process.
    ''' </summary>
    Public Sub New()
        ' Always throws, so every instance must be built with a system module or with an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoVendaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Instancia um novo Business Process com o parametro do usuário.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module creates a BancoDeDados for that same module, always with an empty
        ' second argument. A module value outside these cases leaves _BDados as Nothing while
        ' _usuarioVO is still stored.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BaseComum
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BaseComum, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Acesso
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Acesso, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.DocumentosFiscais
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DocumentosFiscais, "")
            Case Comum.Enumerador.ModuloSistema.Estatisticas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estatisticas, "")
            Case Comum.Enumerador.ModuloSistema.Posicao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Posicao, "")
            Case Comum.Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")
            Case Comum.Enumerador.ModuloSistema.Licenciamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Licenciamento, "")
        End Select
        ' Keeps the user reference for the permission lookups that every operation performs.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Instancia o Business Process.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of creating one. This is what lets the Friend
        ' _consultar and _obter methods run on a connection the caller has already opened.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Informa o objeto de acesso ao banco de dados.
    ''' </summary>
    ''' <value>Objeto de Acesso ao Banco de Dados.</value>
    ''' <returns>Objeto de Acesso ao Banco de Dados.</returns>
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

#Region " Metodos "
    Public Event AndamentoTipoVenda(ByVal DsAndamento As String)

    ''' <summary>
    ''' Consulta a base de dados pelas TipoVenda de acordo com o filtro informado
    ''' </summary>
    ''' <returns>Lista de TipoVenda</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                  Optional ByVal CdTipoVenda As Integer = 0, _
                                  Optional ByVal IcAtivo As Integer = -1, _
                                  Optional ByVal IcExigirCliente As Integer = -1, _
                                  Optional ByVal IcGerarNfNaVenda As Integer = -1, _
                                  Optional ByVal NoFormaRecebimento As Integer = Nothing) As List(Of TipoVendaBO)

        ' A new DAL instance comes from the factory on each call; nothing about it is cached in
        ' the BP.
        Dim oTipoVendaDAL As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
        Dim drTipoVenda As Common.DbDataReader = Nothing
        Dim lista As List(Of TipoVendaBO) = New List(Of TipoVendaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Filter values go to the DAL exactly as received. The defaults are 0 for the codes
            ' and -1 for the Ic flags. NoFormaRecebimento defaults to Nothing, which for an
            ' Integer is 0. How these values narrow the query is decided by the DAL.
            drTipoVenda = oTipoVendaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoVenda, _
                                                   IcAtivo, IcExigirCliente, IcGerarNfNaVenda, NoFormaRecebimento)

            ' Builds one TipoVendaBO per row, each bound to BDados. A query with no rows returns
            ' an empty list, never Nothing.
            Do While drTipoVenda.Read
                Dim oTipoVendaBO As New TipoVendaBO(BDados)
                With oTipoVendaBO
                    ' Each column is checked for DBNull before being assigned. Codes and numbers
                    ' default to 0, the description to String.Empty and the Ic flags to False. For
                    ' example, a row with Cd_TipoVenda 3 and Ic_Ativo NULL yields CdTipoVenda 3
                    ' and IcAtivo False.
                    If Not drTipoVenda.Item("Cd_PessoaUsuaria") Is DBNull.Value Then _
                        .CdPessoaUsuaria = drTipoVenda.Item("Cd_PessoaUsuaria") Else _
                        .CdPessoaUsuaria = 0
                    If Not drTipoVenda.Item("Cd_TipoVenda") Is DBNull.Value Then _
                        .CdTipoVenda = drTipoVenda.Item("Cd_TipoVenda") Else _
                        .CdTipoVenda = 0
                    If Not drTipoVenda.Item("Ds_TipoVenda") Is DBNull.Value Then _
                        .DsTipoVenda = drTipoVenda.Item("Ds_TipoVenda") Else _
                        .DsTipoVenda = String.Empty
                    If Not drTipoVenda.Item("Ic_Ativo") Is DBNull.Value Then _
                        .IcAtivo = drTipoVenda.Item("Ic_Ativo") Else _
                        .IcAtivo = False
                    If Not drTipoVenda.Item("Ic_ExigirCliente") Is DBNull.Value Then _
                        .IcExigirCliente = drTipoVenda.Item("Ic_ExigirCliente") Else _
                        .IcExigirCliente = False
                    If Not drTipoVenda.Item("Ic_GerarNfNaVenda") Is DBNull.Value Then _
                        .IcGerarNfNaVenda = drTipoVenda.Item("Ic_GerarNfNaVenda") Else _
                        .IcGerarNfNaVenda = False
                    If Not drTipoVenda.Item("Ic_Sincronizado") Is DBNull.Value Then _
                        .IcSincronizado = drTipoVenda.Item("Ic_Sincronizado") Else _
                        .IcSincronizado = False
                    If Not drTipoVenda.Item("No_FormaRecebimento") Is DBNull.Value Then _
                        .NoFormaRecebimento = drTipoVenda.Item("No_FormaRecebimento") Else _
                        .NoFormaRecebimento = 0
                    If Not drTipoVenda.Item("No_CheckSum") Is DBNull.Value Then _
                        .NoCheckSum = drTipoVenda.Item("No_CheckSum") Else _
                        .NoCheckSum = 0
                End With
                lista.Add(oTipoVendaBO)
            Loop

        Catch ex As Exception
            ' Rethrows to the caller; the Finally block still closes the connection and reader.
            Throw ex

        Finally
            ' Runs on success and on failure alike. The reader stays Nothing if the failure
            ' happened before the DAL call, which is why it is tested before Close.
            BDados.FecharConexao()
            If Not drTipoVenda Is Nothing Then _
                drTipoVenda.Close()

        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Obtem uma TipoVenda a partir do Identificador
    ''' </summary>
    ''' <param name="CdTipoVenda">CdTipoVenda da TipoVenda</param>
    ''' <returns>TipoVenda</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdTipoVenda As Integer) As TipoVendaBO

        ' The lookup is refused before touching the database only when both codes are 0. One
        ' non-zero code is enough, so (0, 7) goes on to the DAL.
        If CdPessoaUsuaria = 0 And _
           CdTipoVenda = 0 Then Throw New Exception("Erro na consulta da TipoVenda, não foi informado o código para pesquisa")

        Dim oTipoVendaDAL As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL()
        Dim drTipoVenda As Common.DbDataReader
        Dim oTipoVenda As TipoVendaBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL returns a reader positioned before the first row.
            drTipoVenda = oTipoVendaDAL._obter(BDados, CdPessoaUsuaria, CdTipoVenda)
            ' Only the first row is read. When there is no row the method returns Nothing, so
            ' callers must test the result.
            If drTipoVenda.Read Then
                Dim oTipoVendaBO As New TipoVendaBO(BDados)
                With oTipoVendaBO
                    If Not drTipoVenda.Item("Cd_PessoaUsuaria") Is DBNull.Value Then _
                        .CdPessoaUsuaria = drTipoVenda.Item("Cd_PessoaUsuaria") Else _
                        .CdPessoaUsuaria = 0
                    If Not drTipoVenda.Item("Cd_TipoVenda") Is DBNull.Value Then _
                        .CdTipoVenda = drTipoVenda.Item("Cd_TipoVenda") Else _
                        .CdTipoVenda = 0
                    If Not drTipoVenda.Item("Ds_TipoVenda") Is DBNull.Value Then _
                        .DsTipoVenda = drTipoVenda.Item("Ds_TipoVenda") Else _
                        .DsTipoVenda = String.Empty
                    If Not drTipoVenda.Item("Ic_Ativo") Is DBNull.Value Then _
                        .IcAtivo = drTipoVenda.Item("Ic_Ativo") Else _
                        .IcAtivo = False
                    If Not drTipoVenda.Item("Ic_ExigirCliente") Is DBNull.Value Then _
                        .IcExigirCliente = drTipoVenda.Item("Ic_ExigirCliente") Else _
                        .IcExigirCliente = False
                    If Not drTipoVenda.Item("Ic_GerarNfNaVenda") Is DBNull.Value Then _
                        .IcGerarNfNaVenda = drTipoVenda.Item("Ic_GerarNfNaVenda") Else _
                        .IcGerarNfNaVenda = False
                    If Not drTipoVenda.Item("Ic_Sincronizado") Is DBNull.Value Then _
                        .IcSincronizado = drTipoVenda.Item("Ic_Sincronizado") Else _
                        .IcSincronizado = False
                    If Not drTipoVenda.Item("No_FormaRecebimento") Is DBNull.Value Then _
                        .NoFormaRecebimento = drTipoVenda.Item("No_FormaRecebimento") Else _
                        .NoFormaRecebimento = 0
                    If Not drTipoVenda.Item("No_CheckSum") Is DBNull.Value Then _
                        .NoCheckSum = drTipoVenda.Item("No_CheckSum") Else _
                        .NoCheckSum = 0
                End With
                oTipoVenda = oTipoVendaBO
            End If
        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection opened at the start whether the read succeeded or threw.
            BDados.FecharConexao()
            If Not drTipoVenda Is Nothing Then _
                drTipoVenda.Close()
        End Try

        Return oTipoVenda

    End Function

    ''' <summary>
    ''' Consulta a base de dados pelas TipoVenda de acordo com o filtro informado
    ''' </summary>
    ''' <returns>Lista de TipoVenda</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                  Optional ByVal CdTipoVenda As Integer = 0, _
                                  Optional ByVal IcAtivo As Integer = -1, _
                                  Optional ByVal IcExigirCliente As Integer = -1, _
                                  Optional ByVal IcGerarNfNaVenda As Integer = -1, _
                                  Optional ByVal NoFormaRecebimento As Integer = Nothing) As List(Of TipoVendaBO)

        ' Same filtering and column mapping as Consultar, except the connection is neither opened
        ' nor closed here. BDados must already be open, typically through the Friend constructor
        ' sharing a caller's connection.
        Dim oTipoVendaDAL As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
        Dim drTipoVenda As Common.DbDataReader = Nothing
        Dim lista As List(Of TipoVendaBO) = New List(Of TipoVendaBO)

        Try

            ' The permission check still runs and loads the user through the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drTipoVenda = oTipoVendaDAL._consultar(BDados, CdPessoaUsuaria, CdTipoVenda, _
                                                   IcAtivo, IcExigirCliente, IcGerarNfNaVenda, NoFormaRecebimento)

            Do While drTipoVenda.Read
                Dim oTipoVendaBO As New TipoVendaBO(BDados)
                With oTipoVendaBO
                    If Not drTipoVenda.Item("Cd_PessoaUsuaria") Is DBNull.Value Then _
                        .CdPessoaUsuaria = drTipoVenda.Item("Cd_PessoaUsuaria") Else _
                        .CdPessoaUsuaria = 0
                    If Not drTipoVenda.Item("Cd_TipoVenda") Is DBNull.Value Then _
                        .CdTipoVenda = drTipoVenda.Item("Cd_TipoVenda") Else _
                        .CdTipoVenda = 0
                    If Not drTipoVenda.Item("Ds_TipoVenda") Is DBNull.Value Then _
                        .DsTipoVenda = drTipoVenda.Item("Ds_TipoVenda") Else _
                        .DsTipoVenda = String.Empty
                    If Not drTipoVenda.Item("Ic_Ativo") Is DBNull.Value Then _
                        .IcAtivo = drTipoVenda.Item("Ic_Ativo") Else _
                        .IcAtivo = False
                    If Not drTipoVenda.Item("Ic_ExigirCliente") Is DBNull.Value Then _
                        .IcExigirCliente = drTipoVenda.Item("Ic_ExigirCliente") Else _
                        .IcExigirCliente = False
                    If Not drTipoVenda.Item("Ic_GerarNfNaVenda") Is DBNull.Value Then _
                        .IcGerarNfNaVenda = drTipoVenda.Item("Ic_GerarNfNaVenda") Else _
                        .IcGerarNfNaVenda = False
                    If Not drTipoVenda.Item("Ic_Sincronizado") Is DBNull.Value Then _
                        .IcSincronizado = drTipoVenda.Item("Ic_Sincronizado") Else _
                        .IcSincronizado = False
                    If Not drTipoVenda.Item("No_FormaRecebimento") Is DBNull.Value Then _
                        .NoFormaRecebimento = drTipoVenda.Item("No_FormaRecebimento") Else _
                        .NoFormaRecebimento = 0
                    If Not drTipoVenda.Item("No_CheckSum") Is DBNull.Value Then _
                        .NoCheckSum = drTipoVenda.Item("No_CheckSum") Else _
                        .NoCheckSum = 0
                End With
                lista.Add(oTipoVendaBO)
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Only the reader is closed; the connection stays open for the caller that owns it.
            If Not drTipoVenda Is Nothing Then _
                drTipoVenda.Close()

        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Obtem uma TipoVenda a partir do Identificador
    ''' </summary>
    ''' <param name="CdTipoVenda">CdTipoVenda da TipoVenda</param>
    ''' <returns>TipoVenda</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef CdTipoVenda As Integer) As TipoVendaBO

        ' Same rule as Obter: throws only when both codes are 0.
        If CdPessoaUsuaria = 0 And _
           CdTipoVenda = 0 Then Throw New Exception("Erro na consulta da TipoVenda, não foi informado o código para pesquisa")

        ' Mirrors Obter without connection handling, so BDados must be open on entry and is left
        ' open on exit.
        Dim oTipoVendaDAL As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL()
        Dim drTipoVenda As Common.DbDataReader
        Dim oTipoVenda As TipoVendaBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drTipoVenda = oTipoVendaDAL._obter(BDados, CdPessoaUsuaria, CdTipoVenda)
            If drTipoVenda.Read Then
                Dim oTipoVendaBO As New TipoVendaBO(BDados)
                With oTipoVendaBO
                    If Not drTipoVenda.Item("Cd_PessoaUsuaria") Is DBNull.Value Then _
                        .CdPessoaUsuaria = drTipoVenda.Item("Cd_PessoaUsuaria") Else _
                        .CdPessoaUsuaria = 0
                    If Not drTipoVenda.Item("Cd_TipoVenda") Is DBNull.Value Then _
                        .CdTipoVenda = drTipoVenda.Item("Cd_TipoVenda") Else _
                        .CdTipoVenda = 0
                    If Not drTipoVenda.Item("Ds_TipoVenda") Is DBNull.Value Then _
                        .DsTipoVenda = drTipoVenda.Item("Ds_TipoVenda") Else _
                        .DsTipoVenda = String.Empty
                    If Not drTipoVenda.Item("Ic_Ativo") Is DBNull.Value Then _
                        .IcAtivo = drTipoVenda.Item("Ic_Ativo") Else _
                        .IcAtivo = False
                    If Not drTipoVenda.Item("Ic_ExigirCliente") Is DBNull.Value Then _
                        .IcExigirCliente = drTipoVenda.Item("Ic_ExigirCliente") Else _
                        .IcExigirCliente = False
                    If Not drTipoVenda.Item("Ic_GerarNfNaVenda") Is DBNull.Value Then _
                        .IcGerarNfNaVenda = drTipoVenda.Item("Ic_GerarNfNaVenda") Else _
                        .IcGerarNfNaVenda = False
                    If Not drTipoVenda.Item("Ic_Sincronizado") Is DBNull.Value Then _
                        .IcSincronizado = drTipoVenda.Item("Ic_Sincronizado") Else _
                        .IcSincronizado = False
                    If Not drTipoVenda.Item("No_FormaRecebimento") Is DBNull.Value Then _
                        .NoFormaRecebimento = drTipoVenda.Item("No_FormaRecebimento") Else _
                        .NoFormaRecebimento = 0
                    If Not drTipoVenda.Item("No_CheckSum") Is DBNull.Value Then _
                        .NoCheckSum = drTipoVenda.Item("No_CheckSum") Else _
                        .NoCheckSum = 0
                End With
                oTipoVenda = oTipoVendaBO
            End If
        Catch ex As Exception
            Throw ex

        Finally
            If Not drTipoVenda Is Nothing Then _
                drTipoVenda.Close()
        End Try

        Return oTipoVenda

    End Function

    ''' <summary>
    ''' Persiste as mudanças atribuídas à TipoVenda.
    ''' </summary>
    Public Sub Salvar(ByRef TipoVendaBO As List(Of TipoVendaBO))
        Try
            ' The connection is opened only to check permission, then closed again before the
            ' transaction starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even if the caller is already inside
            ' one. The connection is reopened inside the scope so that its work is done within
            ' that transaction.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objTipoVendaBO As TipoVendaBO In TipoVendaBO
                    ' Only objects flagged FoiAtualizado are written; unchanged ones are skipped.
                    ' An empty list completes the scope without writing anything.
                    If objTipoVendaBO.FoiAtualizado Then
                        ' Rebinds each BO to this BP's connection before saving, since the BO may
                        ' have been created with a different BancoDeDados.
                        objTipoVendaBO.DefinirBDados(BDados)
                        objTipoVendaBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar returned normally. An exception skips
                ' it, and disposing the uncompleted scope rolls the transaction back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, and also covers a failure during
            ' the permission check.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Persiste as mudanças atribuídas à TipoVenda
    ''' </summary>
    Public Sub Salvar(ByRef TipoVendaBO As TipoVendaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' Same permission-then-transaction sequence as the list overload, for one object. This
            ' overload saves without checking FoiAtualizado.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoVendaBO.DefinirBDados(BDados)
                TipoVendaBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Inicializa uma nova TipoVenda.
    ''' </summary>
    ''' <returns>Um instância de TipoVenda.</returns>
    Public Function Novo() As TipoVendaBO
        Try
            ' The connection is opened only for the permission check.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO is bound to BDados. The Finally block closes the connection after the
            ' return value is set, so the object does its database work later, when Salvar or
            ' Incluir reopens the connection.
            Dim o As New TipoVendaBO(BDados)
            Return o

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Inclui a TipoVenda no banco de dados.
    ''' </summary>
    ''' <returns>Um número inteiro com a operação feita no banco.</returns>
    Public Function Incluir(ByRef TipoVenda As TipoVendaBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' No TransactionScope is used here; the insert runs directly on the connection opened
            ' above.
            TipoVenda.DefinirBDados(BDados)
            ' Returns whatever Int32 _incluir produces, unchanged.
            Return TipoVenda._incluir()

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Altera os dados da TipoVenda.
    ''' </summary>
    Public Sub Alterar(ByRef TipoVenda As TipoVendaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Like Incluir, the change runs on the already open connection without a
            ' TransactionScope.
            TipoVenda.DefinirBDados(BDados)
            TipoVenda._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Sub


    ''' <summary>
    ''' Exclui a TipoVenda.
    ''' </summary>
    Public Sub Excluir(ByRef TipoVendaBO As List(Of TipoVendaBO), _
                       Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' Every object in the list is deleted regardless of FoiAtualizado, unlike the list
            ' form of Salvar. All deletes share one RequiresNew scope, so an exception before
            ' Complete rolls them all back.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objTipoVendaBO As TipoVendaBO In TipoVendaBO
                    objTipoVendaBO.DefinirBDados(BDados)
                    objTipoVendaBO._excluir()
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
    ''' Single-object form of Excluir, using the same close, reopen-in-scope and Complete sequence.
    ''' </summary>
    Public Sub Excluir(ByRef TipoVendaBO As TipoVendaBO, _
                       Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoVendaBO.DefinirBDados(BDados)
                TipoVendaBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with BDados, so the connection must already be
    ''' open; every caller in this class opens it first or receives it open. It then checks dsMetodo
    ''' against the five known operation names.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim ret As Boolean = False
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' Each of the five names returns True. Any other name throws ErroGenericoException instead
        ' of returning False. For example, "Imprimir" yields True, while a misspelt "Consulta"
        ' raises the error with that name in the message.
        Select Case dsMetodo
            Case "Consultar"
                ret = True
            Case "Incluir"
                ret = True
            Case "Alterar"
                ret = True
            Case "Excluir"
                ret = True
            Case "Imprimir"
                ret = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Consulta a base de dados pelas TipoVenda de acordo com o filtro informado
    ''' </summary>
    ''' <returns>Lista de TipoVenda</returns>
    Public Function ConsultarTipoVenda(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                                  Optional ByVal CdTipoVenda As Integer = 0, _
                                  Optional ByVal IcAtivo As Integer = -1, _
                                  Optional ByVal IcExigirCliente As Integer = -1, _
                                  Optional ByVal IcGerarNfNaVenda As Integer = -1, _
                                  Optional ByVal NoFormaRecebimento As Integer = Nothing) As List(Of TipoVendaBO)

        ' Uses the same permission and connection handling as Consultar, but calls the DAL's
        ' _consultarTipoVenda query instead of _consultar.
        Dim oTipoVendaDAL As ITipoVendaDAL = FabricaDeDados.FabricarTipoVendaDAL
        Dim drTipoVenda As Common.DbDataReader = Nothing
        Dim lista As List(Of TipoVendaBO) = New List(Of TipoVendaBO)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The filter parameters go to the DAL with the same defaults as in Consultar.
            drTipoVenda = oTipoVendaDAL._consultarTipoVenda(BDados, CdPessoaUsuaria, CdTipoVenda, _
                                                   IcAtivo, IcExigirCliente, IcGerarNfNaVenda, NoFormaRecebimento)

            Do While drTipoVenda.Read
                Dim oTipoVendaBO As New TipoVendaBO(BDados)
                With oTipoVendaBO
                    ' Only the two receipt-type columns are read. A NULL code becomes 0 and a NULL
                    ' name becomes String.Empty; no other property of each BO is assigned here.
                    If Not drTipoVenda.Item("Cd_TipoRecebimento") Is DBNull.Value Then _
                        .CdTipoRecebimento = drTipoVenda.Item("Cd_TipoRecebimento") Else _
                        .CdTipoRecebimento = 0
                    If Not drTipoVenda.Item("Nm_TipoRecebimento") Is DBNull.Value Then _
                        .NmTipoRecebimento = drTipoVenda.Item("Nm_TipoRecebimento") Else _
                        .NmTipoRecebimento = String.Empty
                End With
                lista.Add(oTipoVendaBO)
            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Closes the connection and then the reader, whether the query succeeded or threw.
            BDados.FecharConexao()
            If Not drTipoVenda Is Nothing Then _
                drTipoVenda.Close()

        End Try

        Return lista

    End Function
#End Region

End Class
