''' <summary>
''' Coordinates reading and writing of integration-parameter rows for one user context. It maps each
''' DbDataReader row, returned by the IParametroIntegracaoDAL that FabricaDeDados supplies, into a
''' ParametroIntegracaoBO. Every operation shares the single BancoDeDados in _BDados, which is built
''' from the system module by the public constructor or handed over by another business object
''' through the Friend constructor. Public methods open that connection, run _acessoPermitido with
''' an operation name, do their work and close the connection in a Finally block, while the Friend
''' _consultar and _obter never open or close it and so run on whatever connection and transaction
''' the caller already holds. Saves and deletes close the connection after the permission check and
''' reopen it inside a new TransactionScope. They bind each BO to BDados with DefinirBDados and
''' commit only when every item finished without an exception.
''' </summary>
Public Class ParametroIntegracaoBP

    ''' <summary>
    ''' Shared by every query, save and delete; each BO this class creates or binds receives this
    ''' same instance, so all work of one BP goes through one database object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Stored exactly as received and handed to Contexto._obterUsuario on every permission check;
    ''' it is exposed read-only through usuarioVO.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Construtor de ParametroIntegracaoBP sem Modulo de Sistema
    ''' </summary>
    Public Sub New()
        ' Always throws, so an instance can only be built with a module and a user or, from inside
        ' the assembly, with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroIntegracaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor da classe ParametroIntegracaoBP
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets a BancoDeDados created for that same module with an empty second
        ' argument; a module value not listed here matches no Case and leaves _BDados as Nothing,
        ' so later calls through BDados would have no object to work on.
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Auxiliar
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Auxiliar, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Central
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Central, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Estoque, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Faturamento, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Expedicao
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Expedicao, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.BancoHoras
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.BancoHoras, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoEletronico
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoEletronico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Servico, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSe, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor de ParametroIntegracaoBP para ser utilizado a partir de outros objetos de negocio
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Reusing the caller's BancoDeDados lets this BP run on the caller's open connection and
        ' transaction, which the Friend _consultar and _obter depend on because they never open or
        ' close it themselves.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Retorna o objeto _BDados
    ''' </summary>
    ''' <returns>BancoDeDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Retorna os dados do ObjetoValor do Usuario
    ''' </summary>
    ''' <returns>UsuarioVO</returns>
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoParametroIntegracao(ByVal DsAndamento As String)
    ''' <summary>
    ''' Consulta o conjunto de itens de tabela de ParametroIntegracao
    ''' </summary>
    ''' <returns>Lista de itens de tabela de ParametroIntegracao </returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroIntegracaoBO)
        ' A new DAL is requested from the factory on every call, and BDados is passed to it on
        ' each query, so the connection must be opened before the query runs, which is why
        ' AbrirConexao is the first step in the Try.
        Dim ParametroIntegracaoDAL As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL()
        ' Starts as Nothing so the Finally block can tell whether a reader was ever produced, for
        ' example when the permission check throws before the query.
        Dim TblParametroIntegracao As Common.DbDataReader = Nothing
        Dim _ParametroIntegracao As ParametroIntegracaoBO
        Dim Colecao As New List(Of ParametroIntegracaoBO)
        Try
            BDados.AbrirConexao()
            ' The check runs after the connection is open, since _acessoPermitido passes BDados on
            ' to Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' CdPessoaUsuaria, 0 when omitted, is passed unchanged to the DAL, which decides how
            ' the rows are filtered.
            TblParametroIntegracao = ParametroIntegracaoDAL._consultar(BDados, CdPessoaUsuaria)
            ' One BO is created per row; when the query returns no rows the loop never runs and
            ' the method returns an empty list rather than Nothing.
            Do While (TblParametroIntegracao.Read())
                ' Each BO receives the same BDados instance that read its row.
                _ParametroIntegracao = New ParametroIntegracaoBO(BDados)
                With _ParametroIntegracao
                    ' Every column follows the same rule: DBNull becomes a neutral default (0 for
                    ' numbers, String.Empty for text, False for Ic_Sincronizado), otherwise the
                    ' raw value is assigned and converted to the property type. For example, a row
                    ' with Ds_Login NULL and No_Porta 1433 yields DsLogin = "" and NoPorta = 1433.
                    If TblParametroIntegracao("Cd_CondPagVendaACredito") IsNot System.DBNull.Value Then
                        .CdCondPagVendaACredito = TblParametroIntegracao("Cd_CondPagVendaACredito")
                    Else
                        .CdCondPagVendaACredito = 0
                    End If
                    If TblParametroIntegracao("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = TblParametroIntegracao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If TblParametroIntegracao("Cd_TipoIntegracao") IsNot System.DBNull.Value Then
                        .CdTipoIntegracao = TblParametroIntegracao("Cd_TipoIntegracao")
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If TblParametroIntegracao("Ds_Conexao") IsNot System.DBNull.Value Then
                        .DsConexao = TblParametroIntegracao("Ds_Conexao")
                    Else
                        .DsConexao = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_DB") IsNot System.DBNull.Value Then
                        .DsDB = TblParametroIntegracao("Ds_DB")
                    Else
                        .DsDB = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Login") IsNot System.DBNull.Value Then
                        .DsLogin = TblParametroIntegracao("Ds_Login")
                    Else
                        .DsLogin = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Senha") IsNot System.DBNull.Value Then
                        .DsSenha = TblParametroIntegracao("Ds_Senha")
                    Else
                        .DsSenha = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Servidor") IsNot System.DBNull.Value Then
                        .DsServidor = TblParametroIntegracao("Ds_Servidor")
                    Else
                        .DsServidor = String.Empty
                    End If
                    If TblParametroIntegracao("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = TblParametroIntegracao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If TblParametroIntegracao("Id_Empresa") IsNot System.DBNull.Value Then
                        .IdEmpresa = TblParametroIntegracao("Id_Empresa")
                    Else
                        .IdEmpresa = 0
                    End If
                    If TblParametroIntegracao("No_Porta") IsNot System.DBNull.Value Then
                        .NoPorta = TblParametroIntegracao("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If TblParametroIntegracao("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = TblParametroIntegracao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The BO is added only after all eleven columns are mapped, so a conversion error
                ' on any column stops the whole call instead of adding a half-filled item.
                Colecao.Add(_ParametroIntegracao)
            Loop
        Catch ex As Exception
            ' The exception goes back to the caller, and the Finally block still runs, so the
            ' connection is closed on success and on failure alike.
            Throw ex
        Finally
            ' Runs on every exit path, including a refused permission, because AbrirConexao was
            ' the first statement in the Try.
            BDados.FecharConexao()
            If TblParametroIntegracao IsNot Nothing Then TblParametroIntegracao.Close()
        End Try
        ' Returned only after the Finally has closed both the connection and the reader.
        Return Colecao
    End Function

    ''' <summary>
    ''' Retorna um objeto valor de ParametroIntegracao da base de dados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária</param>
    ''' <returns>Um objeto da classe ParametroIntegracao</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroIntegracaoBO
        ' Zero is rejected before any database work, so no connection is opened and no permission
        ' is checked for it.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroIntegracao, não foi informado o código para pesquisa")
        End If
        Dim ParametroIntegracaoDAL As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL()
        Dim TblParametroIntegracao As Common.DbDataReader
        Dim _rParametroIntegracao As ParametroIntegracaoBO = Nothing
        Try
            ' Opened here and closed in the Finally, so each call to Obter is self-contained.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TblParametroIntegracao = ParametroIntegracaoDAL._obter(BDados, CdPessoaUsuaria)
            ' Only the first row is read; when there is none, the method returns Nothing, so
            ' callers must test the result before using it.
            If TblParametroIntegracao.Read() Then
                _rParametroIntegracao = New ParametroIntegracaoBO(BDados)
                With _rParametroIntegracao
                    ' Uses the same DBNull-to-default mapping as Consultar, so a BO from Obter and
                    ' one from Consultar for the same row carry identical values.
                    If TblParametroIntegracao("Cd_CondPagVendaACredito") IsNot System.DBNull.Value Then
                        .CdCondPagVendaACredito = TblParametroIntegracao("Cd_CondPagVendaACredito")
                    Else
                        .CdCondPagVendaACredito = 0
                    End If
                    If TblParametroIntegracao("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = TblParametroIntegracao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If TblParametroIntegracao("Cd_TipoIntegracao") IsNot System.DBNull.Value Then
                        .CdTipoIntegracao = TblParametroIntegracao("Cd_TipoIntegracao")
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If TblParametroIntegracao("Ds_Conexao") IsNot System.DBNull.Value Then
                        .DsConexao = TblParametroIntegracao("Ds_Conexao")
                    Else
                        .DsConexao = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_DB") IsNot System.DBNull.Value Then
                        .DsDB = TblParametroIntegracao("Ds_DB")
                    Else
                        .DsDB = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Login") IsNot System.DBNull.Value Then
                        .DsLogin = TblParametroIntegracao("Ds_Login")
                    Else
                        .DsLogin = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Senha") IsNot System.DBNull.Value Then
                        .DsSenha = TblParametroIntegracao("Ds_Senha")
                    Else
                        .DsSenha = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Servidor") IsNot System.DBNull.Value Then
                        .DsServidor = TblParametroIntegracao("Ds_Servidor")
                    Else
                        .DsServidor = String.Empty
                    End If
                    If TblParametroIntegracao("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = TblParametroIntegracao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If TblParametroIntegracao("Id_Empresa") IsNot System.DBNull.Value Then
                        .IdEmpresa = TblParametroIntegracao("Id_Empresa")
                    Else
                        .IdEmpresa = 0
                    End If
                    If TblParametroIntegracao("No_Porta") IsNot System.DBNull.Value Then
                        .NoPorta = TblParametroIntegracao("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If TblParametroIntegracao("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = TblParametroIntegracao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection opened at the start of the Try on every path, including the
            ' zero-less permission failure.
            BDados.FecharConexao()
            If TblParametroIntegracao IsNot Nothing Then TblParametroIntegracao.Close()
        End Try
        ' Nothing when the DAL returned no row for CdPessoaUsuaria.
        Return _rParametroIntegracao
    End Function

#Region "INTERNALS"
    ''' <summary>
    ''' Consulta o conjunto de ParametroIntegracao permitindo uma transação externa na BDados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária</param>
    ''' <returns>Lista de ParametroIntegracao</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroIntegracaoBO)
        ' Same mapping as Consultar, but BDados is neither opened nor closed here: the caller must
        ' already have the connection open, and any transaction it holds stays in place after the
        ' call.
        Dim ParametroIntegracaoDAL As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL()
        Dim TblParametroIntegracao As Common.DbDataReader = Nothing
        Dim _ParametroIntegracao As ParametroIntegracaoBO
        Dim Colecao As New List(Of ParametroIntegracaoBO)
        Try
            ' The permission check still runs, and it runs on the caller's connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            TblParametroIntegracao = ParametroIntegracaoDAL._consultar(BDados, CdPessoaUsuaria)
            Do While (TblParametroIntegracao.Read())
                _ParametroIntegracao = New ParametroIntegracaoBO(BDados)
                With _ParametroIntegracao
                    If TblParametroIntegracao("Cd_CondPagVendaACredito") IsNot System.DBNull.Value Then
                        .CdCondPagVendaACredito = TblParametroIntegracao("Cd_CondPagVendaACredito")
                    Else
                        .CdCondPagVendaACredito = 0
                    End If
                    If TblParametroIntegracao("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = TblParametroIntegracao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If TblParametroIntegracao("Cd_TipoIntegracao") IsNot System.DBNull.Value Then
                        .CdTipoIntegracao = TblParametroIntegracao("Cd_TipoIntegracao")
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If TblParametroIntegracao("Ds_Conexao") IsNot System.DBNull.Value Then
                        .DsConexao = TblParametroIntegracao("Ds_Conexao")
                    Else
                        .DsConexao = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_DB") IsNot System.DBNull.Value Then
                        .DsDB = TblParametroIntegracao("Ds_DB")
                    Else
                        .DsDB = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Login") IsNot System.DBNull.Value Then
                        .DsLogin = TblParametroIntegracao("Ds_Login")
                    Else
                        .DsLogin = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Senha") IsNot System.DBNull.Value Then
                        .DsSenha = TblParametroIntegracao("Ds_Senha")
                    Else
                        .DsSenha = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Servidor") IsNot System.DBNull.Value Then
                        .DsServidor = TblParametroIntegracao("Ds_Servidor")
                    Else
                        .DsServidor = String.Empty
                    End If
                    If TblParametroIntegracao("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = TblParametroIntegracao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If TblParametroIntegracao("Id_Empresa") IsNot System.DBNull.Value Then
                        .IdEmpresa = TblParametroIntegracao("Id_Empresa")
                    Else
                        .IdEmpresa = 0
                    End If
                    If TblParametroIntegracao("No_Porta") IsNot System.DBNull.Value Then
                        .NoPorta = TblParametroIntegracao("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If TblParametroIntegracao("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = TblParametroIntegracao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Each mapped row is appended in the order the reader returns them.
                Colecao.Add(_ParametroIntegracao)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, leaving the caller's connection open for further work in
            ' the same transaction.
            If TblParametroIntegracao IsNot Nothing Then TblParametroIntegracao.Close()
        End Try
        ' An empty list when the reader had no rows.
        Return Colecao
    End Function

    ''' <summary>
    ''' Retorna um objeto valor de ParametroIntegracao da base de dados
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Código da pessoa usuária</param>
    ''' <returns>Um objeto da classe ParametroIntegracao</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroIntegracaoBO
        ' Zero is rejected before touching the caller's connection.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroIntegracao, não foi informado o código para pesquisa")
        End If
        Dim ParametroIntegracaoDAL As IParametroIntegracaoDAL = FabricaDeDados.FabricarParametroIntegracaoDAL()
        Dim TblParametroIntegracao As Common.DbDataReader
        Dim _rParametroIntegracao As ParametroIntegracaoBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on the caller's connection; a missing row leaves the result as Nothing.
            TblParametroIntegracao = ParametroIntegracaoDAL._obter(BDados, CdPessoaUsuaria)
            If TblParametroIntegracao.Read() Then
                _rParametroIntegracao = New ParametroIntegracaoBO(BDados)
                With _rParametroIntegracao
                    If TblParametroIntegracao("Cd_CondPagVendaACredito") IsNot System.DBNull.Value Then
                        .CdCondPagVendaACredito = TblParametroIntegracao("Cd_CondPagVendaACredito")
                    Else
                        .CdCondPagVendaACredito = 0
                    End If
                    If TblParametroIntegracao("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = TblParametroIntegracao("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If TblParametroIntegracao("Cd_TipoIntegracao") IsNot System.DBNull.Value Then
                        .CdTipoIntegracao = TblParametroIntegracao("Cd_TipoIntegracao")
                    Else
                        .CdTipoIntegracao = 0
                    End If
                    If TblParametroIntegracao("Ds_Conexao") IsNot System.DBNull.Value Then
                        .DsConexao = TblParametroIntegracao("Ds_Conexao")
                    Else
                        .DsConexao = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_DB") IsNot System.DBNull.Value Then
                        .DsDB = TblParametroIntegracao("Ds_DB")
                    Else
                        .DsDB = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Login") IsNot System.DBNull.Value Then
                        .DsLogin = TblParametroIntegracao("Ds_Login")
                    Else
                        .DsLogin = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Senha") IsNot System.DBNull.Value Then
                        .DsSenha = TblParametroIntegracao("Ds_Senha")
                    Else
                        .DsSenha = String.Empty
                    End If
                    If TblParametroIntegracao("Ds_Servidor") IsNot System.DBNull.Value Then
                        .DsServidor = TblParametroIntegracao("Ds_Servidor")
                    Else
                        .DsServidor = String.Empty
                    End If
                    If TblParametroIntegracao("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = TblParametroIntegracao("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If TblParametroIntegracao("Id_Empresa") IsNot System.DBNull.Value Then
                        .IdEmpresa = TblParametroIntegracao("Id_Empresa")
                    Else
                        .IdEmpresa = 0
                    End If
                    If TblParametroIntegracao("No_Porta") IsNot System.DBNull.Value Then
                        .NoPorta = TblParametroIntegracao("No_Porta")
                    Else
                        .NoPorta = 0
                    End If
                    If TblParametroIntegracao("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = TblParametroIntegracao("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection belongs to the caller and stays open.
            If TblParametroIntegracao IsNot Nothing Then TblParametroIntegracao.Close()
        End Try
        Return _rParametroIntegracao
    End Function

#End Region

    ''' <summary>
    ''' Grava o conjunto de objetos valor de ParametroIntegracao alterados no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracaoBO">Um Conjunto de objetos Valor de ParametroIntegracao </param>
    Public Sub Salvar(ByRef ParametroIntegracaoBO As List(Of ParametroIntegracaoBO))
        Try
            ' The connection is opened only for the permission check and closed again before the
            ' transaction begins.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction, even when an ambient one exists, and
            ' reopening BDados inside the scope creates the connection within it; this is why
            ' FecharConexao is called just before the scope.
            Using Contexto = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _itemCursor As ParametroIntegracaoBO In ParametroIntegracaoBO
                    ' Only items whose FoiAtualizado flag is set are written; the rest are
                    ' skipped, and a list that is empty or has no changed item completes an empty
                    ' transaction.
                    If _itemCursor.FoiAtualizado Then
                        ' Each item is rebound to this BP's BancoDeDados so its _salvar runs on
                        ' the connection opened inside the scope.
                        _itemCursor.DefinirBDados(BDados)
                        _itemCursor._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned; an exception skips it, and disposing the
                ' scope at End Using then rolls back every item written so far.
                Contexto.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the scope completed, rolled back, or the permission
            ' check failed.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Grava um objeto valor de ParametroIntegracao no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracaoBO">Objeto Valor do ParametroIntegracao </param>
    Public Sub Salvar(ByRef ParametroIntegracaoBO As ParametroIntegracaoBO)
        ' Same steps as the list overload, but the single item is saved without checking
        ' FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Contexto = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroIntegracaoBO.DefinirBDados(BDados)
                ParametroIntegracaoBO._salvar()
                ' Marks the scope to commit; if _salvar throws, this is skipped and the work is
                ' rolled back when the scope is disposed.
                Contexto.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Retorna um BO com as propriedades iniciais
    ''' </summary>
    ''' <returns>um BO de ParametroIntegracao</returns>
    Public Function Novo() As ParametroIntegracaoBO
        ' Requires the Alterar permission rather than Incluir; the connection is opened only for
        ' that check.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is built before the Finally runs, so the new BO leaves with BDados
            ' already closed and is only bound, not saved.
            Return New ParametroIntegracaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui um Objeto Negócio de ParametroIntegracao no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracao">Um item de tabela a ser incluido</param>
    Public Function Incluir(ByRef ParametroIntegracao As ParametroIntegracaoBO) As Integer
        ' Runs without a TransactionScope, on the connection opened here; the Integer returned
        ' comes directly from the BO's _incluir.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binding is required before _incluir so the insert uses this BP's open connection.
            ParametroIntegracao.DefinirBDados(BDados)
            Return ParametroIntegracao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after _incluir returns or throws.
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Grava um objeto valor de ParametroIntegracao no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracao">Objeto Valor do ParametroIntegracao </param>
    Public Sub Alterar(ByRef ParametroIntegracao As ParametroIntegracaoBO)
        ' Unlike Salvar, no TransactionScope is created and FoiAtualizado is not consulted;
        ' _alterar runs directly on the connection opened here.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParametroIntegracao.DefinirBDados(BDados)
            ParametroIntegracao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on success and on failure alike.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um conjunto de objetos valor de ParametroIntegracao no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracaoBO">Um conjunto de objetos valor de ParametroIntegracao </param>
    Public Sub Excluir(ByRef ParametroIntegracaoBO As List(Of ParametroIntegracaoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Every item in the list is deleted, with no filter on FoiAtualizado, inside one new
        ' transaction, so a failure on any item rolls back all earlier deletions from the same
        ' call.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed after the check so the next open happens inside the new transaction scope.
            BDados.FecharConexao()
            Using Contexto = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _itemCursor As ParametroIntegracaoBO In ParametroIntegracaoBO
                    _itemCursor.DefinirBDados(BDados)
                    _itemCursor._excluir()
                Next
                ' Reached only after every _excluir returned; otherwise disposing the scope rolls
                ' the deletions back.
                Contexto.Complete()
            End Using
        Catch errBand As System.Exception
            Throw errBand
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui um objeto valor de ParametroIntegracao no banco de dados
    ''' </summary>
    ''' <param name="ParametroIntegracaoBO">Objeto Valor do ParametroIntegracao </param>
    Public Sub Excluir(ByRef ParametroIntegracaoBO As ParametroIntegracaoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same sequence as the list overload, for a single item in its own new transaction.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Contexto = New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroIntegracaoBO.DefinirBDados(BDados)
                ' Runs on the connection reopened inside the scope, because DefinirBDados was
                ' called just before.
                ParametroIntegracaoBO._excluir()
                Contexto.Complete()
            End Using
        Catch errBand As System.Exception
            Throw errBand
        Finally
            ' Closes the connection on every path, including a refused permission.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Verifica a permissão do usuário para manipulação de uma Funcionalidade
    ''' </summary>
    ''' <param name="dsMetodo">Método atrelado ao Botão</param>
    ''' <returns>True ou False</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Starts False, but each recognised name sets it True, so in practice the function either
        ' returns True or throws.
        Dim Retorno As Boolean = False
        ' The user is resolved through Contexto with the stored usuarioVO and BDados before the
        ' name is examined; public callers have already opened the connection by this point.
        Dim _usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The names match the strings passed by the methods above, Consultar, Incluir, Alterar and
        ' Excluir, plus Imprimir; comparison is on the exact string.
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
                ' Any other name, such as "Salvar", raises ErroGenericoException with that name in
                ' the message instead of returning False, so the callers' own permission
                ' exceptions are raised only when this returns False, which the cases above never
                ' do.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", (dsMetodo + " procure o suporte técnico")))
        End Select
        Return Retorno
    End Function


End Class
