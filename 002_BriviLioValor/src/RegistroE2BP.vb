' Acts as the business-process layer for RegistroE2 records: it picks a database object for a
' system module, checks the user's permission, then reads rows through the DAL from FabricaDeDados
' into RegistroE2BO objects, or hands that database object to the BOs to save, include, change or
' delete them. The Public methods open the connection themselves and close it in Finally. The
' Friend _consultar and _obter leave the connection alone, so the caller must already have it
' open. Batch saves and deletes run inside a new TransactionScope, so either the whole batch is
' kept or none of it is.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class RegistroE2BP

#Region "Atributos"
    ''' <summary>
    ''' Database object shared by every method here and handed to each BO through DefinirBDados or
    ''' its constructor, so all work in one call goes through the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User data passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Construtor padrão, não deve ser utilizado pois é necessário valores de BDados e Servidor.
    ''' Caso ocorra chamada a este construtor será lançado Exception
    ''' </summary>
    Public Sub New()
        ' The object always needs a database object, so this constructor throws instead of
        ' building an object that has none.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroE2BP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' ByRef makes no difference here, since neither parameter is assigned inside the constructor.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module builds its own BancoDeDados with an empty second argument. A module
        ' value with no Case leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.MercP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MercP, "")
            Case Enumerador.ModuloSistema.MercB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MercB, "")
            Case Enumerador.ModuloSistema.Rural
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Rural, "")
            Case Enumerador.ModuloSistema.Cris
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cris, "")
            Case Enumerador.ModuloSistema.Prefeitura
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Prefeitura, "")
            Case Enumerador.ModuloSistema.MercB2
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MercB2, "")
            Case Enumerador.ModuloSistema.ManifestoEletronico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ManifestoEletronico, "")
            Case Enumerador.ModuloSistema.MEDwin
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MEDwin, "")
            Case Enumerador.ModuloSistema.Notas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Notas, "")
            Case Enumerador.ModuloSistema.Pessoas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pessoas, "")
            Case Enumerador.ModuloSistema.Frente
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frente, "")
        End Select

        ' Stored as given, and only read later when a permission check runs.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a database object that already exists, so this BP works on the caller's connection.
    ''' That is the case the Friend _consultar and _obter expect.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' The methods below read the connection through this property rather than the field, so both
    ''' always give the same object.
    ''' </summary>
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

#End Region

#Region "Eventos"
    ''' <summary>
    ''' Event that hands subscribers a progress description as a string.
    ''' </summary>
    Public Event AndamentoRegistroE2(ByVal DsAndamento As String)
#End Region

#Region "Metodos"

#Region "Métodos Consultar"
    '----------------------------------------------------------------------------------------------
    ' Metodos Consultar, podem ser utilizados por rotinas automaticas
    '----------------------------------------------------------------------------------------------
    Public Function Consultar(
        Optional ByVal CdPessoaUsuaria As Int32 = Nothing,
        Optional ByVal CdProduto As Int32 = Nothing
    ) As Generic.List(Of RegistroE2BO)

        ' The DAL comes from the factory, so this class never depends on a concrete data-access
        ' type.
        Dim oRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim drRegistroE2 As System.Data.Common.DbDataReader = Nothing
        Dim olRegistroE2 As New Generic.List(Of RegistroE2BO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The optional codes default to Nothing, which for Int32 is 0. A call with no
            ' arguments therefore passes 0 and 0, and the DAL decides what a zero filter means.
            drRegistroE2 = oRegistroE2._consultar(BDados, CdPessoaUsuaria, CdProduto)

            ' Each row of the reader becomes one new BO bound to the same BDados.
            Do While drRegistroE2.Read()
                Dim olRegistroE2BO As New RegistroE2BO(BDados)
                With olRegistroE2BO
                    ' Every column is checked for DBNull before it is assigned. Numeric and flag
                    ' fields fall back to Nothing (0 or False), and text fields fall back to
                    ' String.Empty, so NmProduto is never Nothing after mapping.
                    If Not drRegistroE2("Cd_PessoaUsuaria") Is System.DBNull.Value _
                    Then .CdPessoaUsuaria = drRegistroE2("Cd_PessoaUsuaria") _
                    Else .CdPessoaUsuaria = Nothing
                    If Not drRegistroE2("Cd_Produto") Is System.DBNull.Value _
                    Then .CdProduto = drRegistroE2("Cd_Produto") _
                    Else .CdProduto = Nothing
                    If Not drRegistroE2("Ds_Unidade") Is System.DBNull.Value _
                    Then .DsUnidade = drRegistroE2("Ds_Unidade") _
                    Else .DsUnidade = System.String.Empty
                    If Not drRegistroE2("Nm_Produto") Is System.DBNull.Value _
                    Then .NmProduto = drRegistroE2("Nm_Produto") _
                    Else .NmProduto = System.String.Empty
                    If Not drRegistroE2("No_ChecksumPAF") Is System.DBNull.Value _
                    Then .NoChecksumPAF = drRegistroE2("No_ChecksumPAF") _
                    Else .NoChecksumPAF = Nothing
                    If Not drRegistroE2("Qt_Estoque") Is System.DBNull.Value _
                    Then .QtEstoque = drRegistroE2("Qt_Estoque") _
                    Else .QtEstoque = Nothing
                    If Not drRegistroE2("Vl_CustoMedio") Is System.DBNull.Value _
                    Then .VlCustoMedio = drRegistroE2("Vl_CustoMedio") _
                    Else .VlCustoMedio = Nothing
                    If Not drRegistroE2("Ic_Sincronizado") Is System.DBNull.Value _
                    Then .IcSincronizado = drRegistroE2("Ic_Sincronizado") _
                    Else .IcSincronizado = Nothing
                    If Not drRegistroE2("No_CheckSum") Is System.DBNull.Value _
                    Then .NoCheckSum = drRegistroE2("No_CheckSum") _
                    Else .NoCheckSum = Nothing
                End With
                ' Rows are added in the order the reader returns them.
                olRegistroE2.Add(olRegistroE2BO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is never left open by this method.
            ' The reader is closed only if the DAL call got as far as returning one.
            BDados.FecharConexao()
            If Not drRegistroE2 Is Nothing Then drRegistroE2.Close()
        End Try

        ' With no matching rows this is an empty list, not Nothing.
        Return olRegistroE2
    End Function

    Public Function Obter(
    ByRef CdPessoaUsuaria As Int32,
    ByRef CdProduto As Int32
    ) As RegistroE2BO

        ' Int32 Nothing is 0, so the call is rejected only when both codes are zero. For example
        ' (0, 0) throws, while (0, 5) or (12, 0) go on to the query.
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing Then _
            Throw New System.Exception("Erro na consulta da RegistroE2, não foi informado o código para pesquisa")

        Dim oRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim drRegistroE2 As System.Data.Common.DbDataReader
        Dim olRegistroE2BO As RegistroE2BO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' Both codes are passed ByRef on to the DAL.
            drRegistroE2 = oRegistroE2._obter(BDados, CdPessoaUsuaria, CdProduto)

            ' Only the first row is read. Any further rows are ignored.
            If drRegistroE2.Read() Then
                Dim olRegistroE2BOt As New RegistroE2BO(BDados)
                With olRegistroE2BOt
                    If Not drRegistroE2("Cd_PessoaUsuaria") Is System.DBNull.Value _
                    Then .CdPessoaUsuaria = drRegistroE2("Cd_PessoaUsuaria") _
                    Else .CdPessoaUsuaria = Nothing
                    If Not drRegistroE2("Cd_Produto") Is System.DBNull.Value _
                    Then .CdProduto = drRegistroE2("Cd_Produto") _
                    Else .CdProduto = Nothing
                    If Not drRegistroE2("Ds_Unidade") Is System.DBNull.Value _
                    Then .DsUnidade = drRegistroE2("Ds_Unidade") _
                    Else .DsUnidade = System.String.Empty
                    If Not drRegistroE2("Nm_Produto") Is System.DBNull.Value _
                    Then .NmProduto = drRegistroE2("Nm_Produto") _
                    Else .NmProduto = System.String.Empty
                    If Not drRegistroE2("No_ChecksumPAF") Is System.DBNull.Value _
                    Then .NoChecksumPAF = drRegistroE2("No_ChecksumPAF") _
                    Else .NoChecksumPAF = Nothing
                    If Not drRegistroE2("Qt_Estoque") Is System.DBNull.Value _
                    Then .QtEstoque = drRegistroE2("Qt_Estoque") _
                    Else .QtEstoque = Nothing
                    If Not drRegistroE2("Vl_CustoMedio") Is System.DBNull.Value _
                    Then .VlCustoMedio = drRegistroE2("Vl_CustoMedio") _
                    Else .VlCustoMedio = Nothing
                    If Not drRegistroE2("Ic_Sincronizado") Is System.DBNull.Value _
                    Then .IcSincronizado = drRegistroE2("Ic_Sincronizado") _
                    Else .IcSincronizado = Nothing
                    If Not drRegistroE2("No_CheckSum") Is System.DBNull.Value _
                    Then .NoCheckSum = drRegistroE2("No_CheckSum") _
                    Else .NoCheckSum = Nothing
                End With
                ' The BO is assigned only after all its fields are set. If no row matched, the
                ' method returns Nothing.
                olRegistroE2BO = olRegistroE2BOt
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is closed whether or not a row was found.
            BDados.FecharConexao()
            If Not drRegistroE2 Is Nothing Then drRegistroE2.Close()
        End Try

        Return olRegistroE2BO
    End Function
#End Region

    Friend Function _consultar(
    Optional ByVal CdPessoaUsuaria As Int32 = Nothing,
    Optional ByVal CdProduto As Int32 = Nothing
    ) As Generic.List(Of RegistroE2BO)

        ' Same mapping as Consultar, but this version neither opens nor closes BDados. It is meant
        ' for callers that already hold an open connection, for example inside another operation's
        ' transaction.
        Dim oRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim drRegistroE2 As System.Data.Common.DbDataReader = Nothing
        Dim olRegistroE2 As New Generic.List(Of RegistroE2BO)

        Try

            ' The permission check still runs, and it needs the caller's connection to be open.
            If Not _acessoPermitido("Consultar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drRegistroE2 = oRegistroE2._consultar(BDados, CdPessoaUsuaria, CdProduto)

            Do While drRegistroE2.Read()
                Dim olRegistroE2BO As New RegistroE2BO(BDados)
                With olRegistroE2BO
                    If Not drRegistroE2("Cd_PessoaUsuaria") Is System.DBNull.Value _
                    Then .CdPessoaUsuaria = drRegistroE2("Cd_PessoaUsuaria") _
                    Else .CdPessoaUsuaria = Nothing
                    If Not drRegistroE2("Cd_Produto") Is System.DBNull.Value _
                    Then .CdProduto = drRegistroE2("Cd_Produto") _
                    Else .CdProduto = Nothing
                    If Not drRegistroE2("Ds_Unidade") Is System.DBNull.Value _
                    Then .DsUnidade = drRegistroE2("Ds_Unidade") _
                    Else .DsUnidade = System.String.Empty
                    If Not drRegistroE2("Nm_Produto") Is System.DBNull.Value _
                    Then .NmProduto = drRegistroE2("Nm_Produto") _
                    Else .NmProduto = System.String.Empty
                    If Not drRegistroE2("No_ChecksumPAF") Is System.DBNull.Value _
                    Then .NoChecksumPAF = drRegistroE2("No_ChecksumPAF") _
                    Else .NoChecksumPAF = Nothing
                    If Not drRegistroE2("Qt_Estoque") Is System.DBNull.Value _
                    Then .QtEstoque = drRegistroE2("Qt_Estoque") _
                    Else .QtEstoque = Nothing
                    If Not drRegistroE2("Vl_CustoMedio") Is System.DBNull.Value _
                    Then .VlCustoMedio = drRegistroE2("Vl_CustoMedio") _
                    Else .VlCustoMedio = Nothing
                    If Not drRegistroE2("Ic_Sincronizado") Is System.DBNull.Value _
                    Then .IcSincronizado = drRegistroE2("Ic_Sincronizado") _
                    Else .IcSincronizado = Nothing
                    If Not drRegistroE2("No_CheckSum") Is System.DBNull.Value _
                    Then .NoCheckSum = drRegistroE2("No_CheckSum") _
                    Else .NoCheckSum = Nothing
                End With
                olRegistroE2.Add(olRegistroE2BO)
            Loop
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller.
            If Not drRegistroE2 Is Nothing Then drRegistroE2.Close()
        End Try

        Return olRegistroE2
    End Function

    Friend Function _obter(
        ByRef CdPessoaUsuaria As Int32,
        ByRef CdProduto As Int32
    ) As RegistroE2BO

        ' Uses the same zero rule as Obter: both codes at 0 raise an error before any database
        ' access.
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing Then _
            Throw New System.Exception("Erro na consulta da RegistroE2, não foi informado o código para pesquisa")

        Dim oRegistroE2 As IRegistroE2DAL = FabricaDeDados.FabricarRegistroE2DAL()
        Dim drRegistroE2 As System.Data.Common.DbDataReader
        Dim olRegistroE2BO As RegistroE2BO = Nothing

        Try
            If Not _acessoPermitido("Consultar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The connection must already be open, since this method never calls AbrirConexao.
            drRegistroE2 = oRegistroE2._obter(BDados, CdPessoaUsuaria, CdProduto)

            If drRegistroE2.Read() Then
                Dim olRegistroE2BOt As New RegistroE2BO(BDados)
                With olRegistroE2BOt
                    If Not drRegistroE2("Cd_PessoaUsuaria") Is System.DBNull.Value _
                    Then .CdPessoaUsuaria = drRegistroE2("Cd_PessoaUsuaria") _
                    Else .CdPessoaUsuaria = Nothing
                    If Not drRegistroE2("Cd_Produto") Is System.DBNull.Value _
                    Then .CdProduto = drRegistroE2("Cd_Produto") _
                    Else .CdProduto = Nothing
                    If Not drRegistroE2("Ds_Unidade") Is System.DBNull.Value _
                    Then .DsUnidade = drRegistroE2("Ds_Unidade") _
                    Else .DsUnidade = System.String.Empty
                    If Not drRegistroE2("Nm_Produto") Is System.DBNull.Value _
                    Then .NmProduto = drRegistroE2("Nm_Produto") _
                    Else .NmProduto = System.String.Empty
                    If Not drRegistroE2("No_ChecksumPAF") Is System.DBNull.Value _
                    Then .NoChecksumPAF = drRegistroE2("No_ChecksumPAF") _
                    Else .NoChecksumPAF = Nothing
                    If Not drRegistroE2("Qt_Estoque") Is System.DBNull.Value _
                    Then .QtEstoque = drRegistroE2("Qt_Estoque") _
                    Else .QtEstoque = Nothing
                    If Not drRegistroE2("Vl_CustoMedio") Is System.DBNull.Value _
                    Then .VlCustoMedio = drRegistroE2("Vl_CustoMedio") _
                    Else .VlCustoMedio = Nothing
                    If Not drRegistroE2("Ic_Sincronizado") Is System.DBNull.Value _
                    Then .IcSincronizado = drRegistroE2("Ic_Sincronizado") _
                    Else .IcSincronizado = Nothing
                    If Not drRegistroE2("No_CheckSum") Is System.DBNull.Value _
                    Then .NoCheckSum = drRegistroE2("No_CheckSum") _
                    Else .NoCheckSum = Nothing
                End With
                olRegistroE2BO = olRegistroE2BOt
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is left open, because closing it here would cut off the caller's
            ' further work.
            If Not drRegistroE2 Is Nothing Then drRegistroE2.Close()
        End Try

        ' Returns Nothing when no row matches.
        Return olRegistroE2BO
    End Function

#Region "Métodos Salvar de lista"
    '----------------------------------------------------------------------------------------------
    ' Metodos Salvar de lista Normalmente utilizados em telas
    ' ou rotinas automaticas de atuaalização de grande massa de dados
    ' obs.. pode ser utilizado em rotinas que não sejam automaticas, 
    ' pois o framework faz o tratamento adequado
    '----------------------------------------------------------------------------------------------
    Public Sub Salvar(ByRef RegistroE2BO As Generic.List(Of RegistroE2BO))
        Try
            ' The permission check uses a short connection of its own, closed again before the
            ' transaction starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction, even if the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened inside the scope, so the work done on it belongs to the
                ' new transaction.
                BDados.AbrirConexao()
                For Each oBO As RegistroE2BO In RegistroE2BO
                    ' Only BOs that report changes are written. Unchanged items are skipped and
                    ' are never given the connection.
                    If oBO.FoiAtualizado() Then
                        ' Each BO receives this object's connection before saving, so every write
                        ' in the batch shares one connection and one transaction.
                        oBO.DefinirBDados(BDados)
                        oBO._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeds. An exception skips Complete, and leaving
                ' the Using block then rolls the whole batch back.
                Scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Closes the connection opened inside the scope, even after a failure.
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Métodos Salvar"

    '----------------------------------------------------------------------------------------------
    ' Metodos Salvar Normalmente utilizados em telas
    ' ou rotinas automaticas de atuaalização de grande massa de dados
    ' obs.. pode ser utilizado em rotinas que não sejam automaticas, 
    ' pois o framework faz o tratamento adequado
    '----------------------------------------------------------------------------------------------
    Public Sub Salvar(ByRef RegistroE2BO As RegistroE2BO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' A single record still gets its own new transaction, so a _salvar that fails part way
            ' is rolled back.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO is written whatever it reports from FoiAtualizado. Only the list version
                ' filters on that flag.
                RegistroE2BO.DefinirBDados(BDados)
                RegistroE2BO._salvar()
                Scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Métodos Novo"
    '----------------------------------------------------------------------------------------------
    ' Metodos Novo 
    ' não existe metodo privado pois não é necessário
    '----------------------------------------------------------------------------------------------
    Public Function Novo() As RegistroE2BO
        Try
            ' The connection is opened only so the permission check can load the user, and Finally
            ' closes it after the Return.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The new BO keeps a reference to BDados, whose connection is already closed when this
            ' returns.
            Return New RegistroE2BO(BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Métodos Incluir"
    '----------------------------------------------------------------------------------------------
    ' Metodos Incluir 
    '----------------------------------------------------------------------------------------------
    Public Function Incluir(ByRef RegistroE2 As RegistroE2BO) As Int32
        Try
            ' There is no TransactionScope here, so _incluir runs on the plain connection without
            ' a new transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            RegistroE2.DefinirBDados(BDados)
            ' The Int32 that _incluir produces is passed straight back to the caller.
            Return RegistroE2._incluir()
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Métodos Alterar"
    '----------------------------------------------------------------------------------------------
    ' Metodos Alterar  
    '----------------------------------------------------------------------------------------------
    Public Sub Alterar(ByRef RegistroE2 As RegistroE2BO)
        Try
            ' Like Incluir, this runs without a transaction scope, and the connection is closed in
            ' Finally.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            RegistroE2.DefinirBDados(BDados)
            ' The BO is bound to this connection first, so _alterar writes through it.
            RegistroE2._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Métodos Excluir"
    '----------------------------------------------------------------------------------------------
    ' Metodos Excluir Normalmente utilizados em telas
    ' ou rotinas automaticas de atuaalização de grande massa de dados
    ' obs.. pode ser utilizado em rotinas que não sejam automaticas, 
    ' pois o framework faz o tratamento adequado
    '----------------------------------------------------------------------------------------------
    Public Sub Excluir(ByRef RegistroE2BO As Generic.List(Of RegistroE2BO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            ' Checks the "Excluir" permission on a short connection, then deletes the list inside
            ' a new transaction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item is deleted, with no FoiAtualizado filter as in the list Salvar. One
                ' failure rolls back all deletions made so far.
                For Each oBO As RegistroE2BO In RegistroE2BO
                    oBO.DefinirBDados(BDados)
                    oBO._excluir()
                Next
                ' Commits only after every _excluir has run without an exception.
                Scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    Public Sub Excluir(ByRef RegistroE2BO As RegistroE2BO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") _
            Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' Each single deletion also runs in its own new transaction, kept only if _excluir
            ' returns normally.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RegistroE2BO.DefinirBDados(BDados)
                RegistroE2BO._excluir()
                Scope.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Método Acesso Permitido"

    ''' <summary>
    ''' Método que verifica se o usuário tem permissão de acesso ao
    ''' metodo informado. deve ser feito uma validação para cada 
    ''' metodo da classe da BO e BP
    ''' </summary>
    ''' <param name="dsMetodo">Ds_Metodo que esta tentando acessar</param>
    ''' <returns>Boolean indicando se o usuário pode ou não acessar o metodo</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, but every accepted name below sets it to True.
        Dim IcPermitido As Boolean = False
        ' Loads the user through the current connection, so BDados must be open when this runs.
        Dim olUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Exact, case-sensitive match on the names passed by the methods above: "Consultar",
        ' "Incluir", "Alterar" and "Excluir". "Impremir" is also accepted as written.
        Select Case dsMetodo
            Case "Consultar"
                IcPermitido = True
            Case "Incluir"
                IcPermitido = True
            Case "Alterar"
                IcPermitido = True
            Case "Excluir"
                IcPermitido = True
            Case "Impremir"
                IcPermitido = True
            Case Else
                ' A name not in the list throws instead of returning False, so a misspelt method
                ' name surfaces as this error and not as a denied permission.
                Throw New ErroGenericoException(System.String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' For every accepted name this is True.
        Return IcPermitido
    End Function

#End Region
#End Region

End Class
