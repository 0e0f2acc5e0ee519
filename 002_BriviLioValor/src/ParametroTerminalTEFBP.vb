' Loads, creates, saves and deletes ParametroTerminalTEFBO records keyed by a user code, using a
' data-access object from FabricaDeDados and a single BancoDeDados connection held by the
' instance. Read methods walk a DbDataReader and copy each column into a new business object,
' turning database NULLs into 0, an empty string or False. Every public data method opens the
' connection, runs _acessoPermitido, does its work and closes the connection in a Finally block.
' List saves and deletes run inside a new TransactionScope, so the whole batch commits or none of
' it does. The Friend _consultar and _obter variants skip opening and closing, so the caller must
' already hold an open connection on the same BancoDeDados.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class ParametroTerminalTEFBP
    ''' <summary>
    ''' Connection wrapper shared by every method and handed to each business object built or saved
    ''' here, so all of them work through the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity given to Contexto._obterUsuario on every permission check; set once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' The parameterless constructor always throws, so no instance can exist without a system
        ' module or an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroTerminalTEFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, always with an empty second argument. A
    ''' module value not listed in the Select leaves _BDados as Nothing, and the first
    ''' BDados.AbrirConexao call then fails with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(ModuloSistema.ValorPosSitef, "")
            Case ModuloSistema.CAIXALOJAFRENTE
                _BDados = New BancoDeDados(ModuloSistema.CAIXALOJAFRENTE, "")
            Case ModuloSistema.CONTASAPAGAR
                _BDados = New BancoDeDados(ModuloSistema.CONTASAPAGAR, "")
            Case ModuloSistema.CONTASARECEBER
                _BDados = New BancoDeDados(ModuloSistema.CONTASARECEBER, "")
            Case ModuloSistema.CONTROLEBACKOFFICE
                _BDados = New BancoDeDados(ModuloSistema.CONTROLEBACKOFFICE, "")
            Case ModuloSistema.CONTROLEPESSOAL
                _BDados = New BancoDeDados(ModuloSistema.CONTROLEPESSOAL, "")
            Case ModuloSistema.ECF
                _BDados = New BancoDeDados(ModuloSistema.ECF, "")
            Case ModuloSistema.RETAGUARDA
                _BDados = New BancoDeDados(ModuloSistema.RETAGUARDA, "")
            Case ModuloSistema.CONTROLADOR
                _BDados = New BancoDeDados(ModuloSistema.CONTROLADOR, "")
            Case ModuloSistema.DFE
                _BDados = New BancoDeDados(ModuloSistema.DFE, "")
            Case ModuloSistema.INTEGRACAOESTOQUE
                _BDados = New BancoDeDados(ModuloSistema.INTEGRACAOESTOQUE, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados supplied by other code in the same assembly. This lets the Friend
    ''' methods below run on a connection the caller has already opened, and possibly inside the
    ''' caller's transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the shared connection wrapper; all methods below reach the database through this
    ''' property rather than the field.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido to resolve the session user on every call.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Métodos Públicos"

#Region "Métodos Consultar"
    ''' <summary>
    ''' Opens the connection before the permission check because _acessoPermitido resolves the user
    ''' through BDados. CdPessoaUsuaria, 0 by default, is passed unchanged to the data layer's
    ''' _consultar, which decides how the rows are filtered. Returns an empty list when the reader
    ''' yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroTerminalTEFBO)
        ' A new data-access object comes from the factory on each call; no instance of it is kept
        ' between calls.
        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL()
        Dim ParametroTerminalTEFDR As Common.DbDataReader = Nothing
        Dim ParametroTerminalTEFBO As ParametroTerminalTEFBO
        Dim colecaoParametroTerminalTEF As New List(Of ParametroTerminalTEFBO)

        Try
            BDados.AbrirConexao()
            ' An unknown method name makes _acessoPermitido throw its own exception. A False
            ' result would raise this message instead, and in both cases the Finally still closes
            ' the connection.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuario nao tem permissao para consultar")

            '-- Faz a consulta de acordo com os parametros estabelecidos
            ParametroTerminalTEFDR = ParametroTerminalTEFDAL._consultar(BDados, CdPessoaUsuaria)

            '-- Cria a colecao de objetos conforme o retorno da consulta
            While ParametroTerminalTEFDR.Read

                ' Each row gets its own business object bound to the same BancoDeDados, so later
                ' saves on that object reuse this instance's connection.
                ParametroTerminalTEFBO = New ParametroTerminalTEFBO(BDados)
                With ParametroTerminalTEFBO
                    ' Each column follows the same rule: a DBNull becomes the type's empty value,
                    ' and anything else is assigned from Object through implicit conversion. A
                    ' column value that cannot convert to the property's type raises
                    ' InvalidCastException and aborts the whole read.
                    If Not ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Is DBNull.Value Then .DsCaminhoArquivosTerminalTEF = ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Else .DsCaminhoArquivosTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Is DBNull.Value Then .DsMensgaemInicialTerminalTEF = ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Else .DsMensgaemInicialTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Is DBNull.Value Then .NoPortaServidorDeTerminalTEF = ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Else .NoPortaServidorDeTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Is DBNull.Value Then .NoTimeOutTerminalTEF = ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Else .NoTimeOutTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Is DBNull.Value Then .QtMaximoConexoesSimultaneas = ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Else .QtMaximoConexoesSimultaneas = 0
                    ' The flag defaults to False on NULL. For example, a row with
                    ' Ic_PermitidoPreAbastecimento NULL and Qt_MaximaDeParcelas 12 gives
                    ' IcPermitidoPreAbastecimento False and QtMaximaDeParcelas 12.
                    If Not ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Is DBNull.Value Then .IcPermitidoPreAbastecimento = ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Else .IcPermitidoPreAbastecimento = False
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Is DBNull.Value Then .NoModoIdentificarFrentista = ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Else .NoModoIdentificarFrentista = 0
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Is DBNull.Value Then .NoModoIdentificarCaixa = ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Else .NoModoIdentificarCaixa = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Is DBNull.Value Then .DsModoIdentificarFrentista = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Else .DsModoIdentificarFrentista = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Is DBNull.Value Then .DsModoIdentificarCaixa = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Else .DsModoIdentificarCaixa = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Is DBNull.Value Then .DsServidorSitef = ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Else .DsServidorSitef = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Is DBNull.Value Then .QtTempoMaximoMinutosMostrarAbastecimento = ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Else .QtTempoMaximoMinutosMostrarAbastecimento = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Is DBNull.Value Then .QtMaximaDeParcelas = ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Else .QtMaximaDeParcelas = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoParcelamento") Is DBNull.Value Then .NoTipoParcelamento = ParametroTerminalTEFDR.Item("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Is DBNull.Value Then .NoTipoRecebimentoAceito = ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Else .NoTipoRecebimentoAceito = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_Loja") Is DBNull.Value Then .DsLoja = ParametroTerminalTEFDR.Item("Ds_Loja") Else .DsLoja = String.Empty
                    ' The checksum is copied as stored, and no check against the other fields
                    ' happens here.
                    If Not ParametroTerminalTEFDR.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ParametroTerminalTEFDR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With

                '-- Adiciona o objeto à coleção
                colecaoParametroTerminalTEF.Add(ParametroTerminalTEFBO)
            End While

        Catch ex As Exception

            ' Rethrows to the caller after the Finally below has run, so a failed read never
            ' leaves the connection open.
            Throw ex

        Finally
            ' The connection is closed first and then the reader. The reader is still Nothing if
            ' the failure happened before the data layer returned it, which is why the Nothing
            ' test is needed.
            BDados.FecharConexao()
            If Not ParametroTerminalTEFDR Is Nothing Then ParametroTerminalTEFDR.Close()
        End Try

        Return colecaoParametroTerminalTEF

    End Function

    ''' <summary>
    ''' Rejects a code of 0 before touching the database, so no connection is opened for that case.
    ''' Only the first row the reader returns is mapped; any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroTerminalTEFBO
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroTerminalTEF, nao foi informado o codigo CdPessoaUsuaria para pesquisa")
        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL()
        Dim ParametroTerminalTEFDR As Common.DbDataReader = Nothing
        Dim ParametroTerminalTEFBO As ParametroTerminalTEFBO = Nothing

        Try
            BDados.AbrirConexao()
            ' Runs after the connection is opened, for the same reason as in Consultar.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuario nao tem permissao para consultar")

            '-- Faz a consulta de acordo com os parametros estabelecidos
            ParametroTerminalTEFDR = ParametroTerminalTEFDAL._obter(BDados, CdPessoaUsuaria)

            '-- Cria o objeto conforme o retorno da consulta
            If ParametroTerminalTEFDR.Read Then

                ParametroTerminalTEFBO = New ParametroTerminalTEFBO(BDados)
                With ParametroTerminalTEFBO
                    If Not ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Is DBNull.Value Then .DsCaminhoArquivosTerminalTEF = ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Else .DsCaminhoArquivosTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Is DBNull.Value Then .DsMensgaemInicialTerminalTEF = ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Else .DsMensgaemInicialTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Is DBNull.Value Then .NoPortaServidorDeTerminalTEF = ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Else .NoPortaServidorDeTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Is DBNull.Value Then .NoTimeOutTerminalTEF = ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Else .NoTimeOutTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Is DBNull.Value Then .QtMaximoConexoesSimultaneas = ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Else .QtMaximoConexoesSimultaneas = 0
                    If Not ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Is DBNull.Value Then .IcPermitidoPreAbastecimento = ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Else .IcPermitidoPreAbastecimento = False
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Is DBNull.Value Then .NoModoIdentificarFrentista = ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Else .NoModoIdentificarFrentista = 0
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Is DBNull.Value Then .NoModoIdentificarCaixa = ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Else .NoModoIdentificarCaixa = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Is DBNull.Value Then .DsModoIdentificarFrentista = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Else .DsModoIdentificarFrentista = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Is DBNull.Value Then .DsModoIdentificarCaixa = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Else .DsModoIdentificarCaixa = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Is DBNull.Value Then .DsServidorSitef = ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Else .DsServidorSitef = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Is DBNull.Value Then .QtTempoMaximoMinutosMostrarAbastecimento = ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Else .QtTempoMaximoMinutosMostrarAbastecimento = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Is DBNull.Value Then .QtMaximaDeParcelas = ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Else .QtMaximaDeParcelas = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoParcelamento") Is DBNull.Value Then .NoTipoParcelamento = ParametroTerminalTEFDR.Item("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Is DBNull.Value Then .NoTipoRecebimentoAceito = ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Else .NoTipoRecebimentoAceito = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_Loja") Is DBNull.Value Then .DsLoja = ParametroTerminalTEFDR.Item("Ds_Loja") Else .DsLoja = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ParametroTerminalTEFDR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                ' Returning from inside Try still runs the Finally, so both the connection and the
                ' reader are closed before the caller gets the object.
                Return ParametroTerminalTEFBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not ParametroTerminalTEFDR Is Nothing Then ParametroTerminalTEFDR.Close()
        End Try

        ' Reached only when no row matched; callers must test for Nothing rather than expect an
        ' exception.
        Return Nothing
    End Function
#End Region 'Métodos Consultar

#Region "Métodos Salvar"
    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all in one new transaction. For example,
    ''' with three changed items where the second item's _salvar throws, Complete is never reached
    ''' and the first item's write is rolled back too.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTerminalTEFBO As List(Of ParametroTerminalTEFBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The permission connection is closed before the scope starts, so that the connection
            ' reopened inside the scope can enlist in the new transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one, so a caller's outer
            ' transaction neither includes nor rolls back this batch.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As ParametroTerminalTEFBO In ParametroTerminalTEFBO
                    If item.FoiAtualizado Then
                        ' Rebinds each item to this instance's BancoDeDados before saving, so
                        ' items loaded through another instance still write on the connection
                        ' opened in this scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                ' Without Complete, disposing the scope at End Using rolls back every write made
                ' in the loop.
                Transacao.Complete()
            End Using

        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the single object inside its own new transaction whether or not FoiAtualizado is set,
    ''' unlike the list overload.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroTerminalTEFBO As ParametroTerminalTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed before the scope for the same enlistment reason as in the list overload.
            BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroTerminalTEFBO.DefinirBDados(BDados)
                ParametroTerminalTEFBO._salvar()
                Transacao.Complete()
            End Using

        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region 'Métodos Salvar

#Region "Métodos Incluir"
    ''' <summary>
    ''' Opens the connection only for the permission check. The new object is bound to BDados but
    ''' not yet written; the Finally closes the connection even though Return sits inside Try.
    ''' </summary>
    Public Function Novo() As ParametroTerminalTEFBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ParametroTerminalTEFBO(BDados)
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts the object on the instance's connection without a TransactionScope and returns the
    ''' code produced by _incluir. That value is returned only on success, because any failure is
    ''' rethrown before the Return is reached.
    ''' </summary>
    Public Function Incluir(ByRef ParametroTerminalTEF As ParametroTerminalTEFBO) As Integer
        Dim _codigo As Integer

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ParametroTerminalTEF.DefinirBDados(BDados)
            _codigo = ParametroTerminalTEF._incluir()

        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

        Return _codigo
    End Function


    ''' <summary>
    ''' Updates through _alterar on a plain connection, with no TransactionScope. A failure inside
    ''' _alterar is not rolled back here the way it is in Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroTerminalTEF As ParametroTerminalTEFBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ParametroTerminalTEF.DefinirBDados(BDados)
            ParametroTerminalTEF._alterar()

        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region 'Métodos Incluir

#Region "Métodos Excluir"

    ''' <summary>
    ''' Deletes every item in the list, whether or not it was changed, inside one new transaction.
    ''' If the third of five deletions throws, the first two are rolled back as well.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTerminalTEFBO As List(Of ParametroTerminalTEFBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' Like Salvar, the permission connection has already been closed, so the one opened
            ' here can join this new transaction.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As ParametroTerminalTEFBO In ParametroTerminalTEFBO
                    item.DefinirBDados(BDados)

                    item._excluir()

                Next
                ' Commits all deletions at once. Reaching End Using without this call discards
                ' them.
                Transacao.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the single object in its own new transaction, with the same open, check, close,
    ''' reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroTerminalTEFBO As ParametroTerminalTEFBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroTerminalTEFBO.DefinirBDados(BDados)

                ParametroTerminalTEFBO._excluir()

                Transacao.Complete()
            End Using
        Catch e As Exception
            Throw e
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region 'Métodos Excluir

#End Region 'Métodos Públicos

#Region "Métodos Friends"

    ''' <summary>
    ''' Same query and column mapping as Consultar, but it neither opens nor closes the connection.
    ''' The caller must open BDados beforehand, because the data layer and the permission check run
    ''' on it as given.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroTerminalTEFBO)
        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL()
        Dim ParametroTerminalTEFDR As Common.DbDataReader = Nothing
        Dim ParametroTerminalTEFBO As ParametroTerminalTEFBO
        Dim colecaoParametroTerminalTEF As New List(Of ParametroTerminalTEFBO)

        Try
            ' The permission check still runs and still needs the caller's open connection to
            ' resolve the user.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuario nao tem permissao para consultar")

            '-- Faz a consulta de acordo com os parametros estabelecidos
            ParametroTerminalTEFDR = ParametroTerminalTEFDAL._consultar(BDados, CdPessoaUsuaria)

            '-- Cria a colecao de objetos conforme o retorno da consulta
            While ParametroTerminalTEFDR.Read

                ParametroTerminalTEFBO = New ParametroTerminalTEFBO(BDados)
                With ParametroTerminalTEFBO
                    If Not ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Is DBNull.Value Then .DsCaminhoArquivosTerminalTEF = ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Else .DsCaminhoArquivosTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Is DBNull.Value Then .DsMensgaemInicialTerminalTEF = ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Else .DsMensgaemInicialTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Is DBNull.Value Then .NoPortaServidorDeTerminalTEF = ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Else .NoPortaServidorDeTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Is DBNull.Value Then .NoTimeOutTerminalTEF = ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Else .NoTimeOutTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Is DBNull.Value Then .QtMaximoConexoesSimultaneas = ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Else .QtMaximoConexoesSimultaneas = 0
                    If Not ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Is DBNull.Value Then .IcPermitidoPreAbastecimento = ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Else .IcPermitidoPreAbastecimento = False
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Is DBNull.Value Then .NoModoIdentificarFrentista = ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Else .NoModoIdentificarFrentista = 0
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Is DBNull.Value Then .NoModoIdentificarCaixa = ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Else .NoModoIdentificarCaixa = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Is DBNull.Value Then .DsModoIdentificarFrentista = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Else .DsModoIdentificarFrentista = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Is DBNull.Value Then .DsModoIdentificarCaixa = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Else .DsModoIdentificarCaixa = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Is DBNull.Value Then .DsServidorSitef = ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Else .DsServidorSitef = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Is DBNull.Value Then .QtTempoMaximoMinutosMostrarAbastecimento = ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Else .QtTempoMaximoMinutosMostrarAbastecimento = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Is DBNull.Value Then .QtMaximaDeParcelas = ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Else .QtMaximaDeParcelas = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoParcelamento") Is DBNull.Value Then .NoTipoParcelamento = ParametroTerminalTEFDR.Item("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Is DBNull.Value Then .NoTipoRecebimentoAceito = ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Else .NoTipoRecebimentoAceito = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_Loja") Is DBNull.Value Then .DsLoja = ParametroTerminalTEFDR.Item("Ds_Loja") Else .DsLoja = String.Empty
                    ' As in Consultar, a NULL checksum becomes 0.
                    If Not ParametroTerminalTEFDR.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ParametroTerminalTEFDR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                '-- Adiciona o objeto à coleção
                colecaoParametroTerminalTEF.Add(ParametroTerminalTEFBO)
            End While

        Catch ex As Exception

            Throw ex

        Finally
            ' Only the reader is closed here; the connection stays open for the caller, who owns
            ' it.
            If Not ParametroTerminalTEFDR Is Nothing Then ParametroTerminalTEFDR.Close()
        End Try

        Return colecaoParametroTerminalTEF

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It applies the same zero-code rejection and first-row-only
    ''' rule, but the caller must have already opened the connection and is responsible for closing
    ''' it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroTerminalTEFBO
        If CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroTerminalTEF, nao foi informado o codigo CdPessoaUsuaria para pesquisa")
        Dim ParametroTerminalTEFDAL As IParametroTerminalTEFDAL = FabricaDeDados.FabricarParametroTerminalTEFDAL()
        Dim ParametroTerminalTEFDR As Common.DbDataReader = Nothing
        Dim ParametroTerminalTEFBO As ParametroTerminalTEFBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuario nao tem permissao para consultar")

            '-- Faz a consulta de acordo com os parametros estabelecidos
            ParametroTerminalTEFDR = ParametroTerminalTEFDAL._obter(BDados, CdPessoaUsuaria)

            '-- Cria o objeto conforme o retorno da consulta
            If ParametroTerminalTEFDR.Read Then

                ParametroTerminalTEFBO = New ParametroTerminalTEFBO(BDados)
                With ParametroTerminalTEFBO
                    If Not ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ParametroTerminalTEFDR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Is DBNull.Value Then .DsCaminhoArquivosTerminalTEF = ParametroTerminalTEFDR.Item("Ds_CaminhoArquivosTerminalTEF") Else .DsCaminhoArquivosTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Is DBNull.Value Then .DsMensgaemInicialTerminalTEF = ParametroTerminalTEFDR.Item("Ds_MensgaemInicialTerminalTEF") Else .DsMensgaemInicialTerminalTEF = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Is DBNull.Value Then .NoPortaServidorDeTerminalTEF = ParametroTerminalTEFDR.Item("No_PortaServidorDeTerminalTEF") Else .NoPortaServidorDeTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Is DBNull.Value Then .NoTimeOutTerminalTEF = ParametroTerminalTEFDR.Item("No_TimeOutTerminalTEF") Else .NoTimeOutTerminalTEF = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Is DBNull.Value Then .QtMaximoConexoesSimultaneas = ParametroTerminalTEFDR.Item("Qt_MaximoConexoesSimultaneas") Else .QtMaximoConexoesSimultaneas = 0
                    If Not ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Is DBNull.Value Then .IcPermitidoPreAbastecimento = ParametroTerminalTEFDR.Item("Ic_PermitidoPreAbastecimento") Else .IcPermitidoPreAbastecimento = False
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Is DBNull.Value Then .NoModoIdentificarFrentista = ParametroTerminalTEFDR.Item("No_ModoIdentificarFrentista") Else .NoModoIdentificarFrentista = 0
                    If Not ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Is DBNull.Value Then .NoModoIdentificarCaixa = ParametroTerminalTEFDR.Item("No_ModoIdentificarCaixa") Else .NoModoIdentificarCaixa = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Is DBNull.Value Then .DsModoIdentificarFrentista = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarFrentista") Else .DsModoIdentificarFrentista = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Is DBNull.Value Then .DsModoIdentificarCaixa = ParametroTerminalTEFDR.Item("Ds_ModoIdentificarCaixa") Else .DsModoIdentificarCaixa = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Is DBNull.Value Then .DsServidorSitef = ParametroTerminalTEFDR.Item("Ds_ServidorSitef") Else .DsServidorSitef = String.Empty
                    If Not ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Is DBNull.Value Then .QtTempoMaximoMinutosMostrarAbastecimento = ParametroTerminalTEFDR.Item("Qt_TempoMaximoMinutosMostrarAbastecimento") Else .QtTempoMaximoMinutosMostrarAbastecimento = 0
                    If Not ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Is DBNull.Value Then .QtMaximaDeParcelas = ParametroTerminalTEFDR.Item("Qt_MaximaDeParcelas") Else .QtMaximaDeParcelas = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoParcelamento") Is DBNull.Value Then .NoTipoParcelamento = ParametroTerminalTEFDR.Item("No_TipoParcelamento") Else .NoTipoParcelamento = 0
                    If Not ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Is DBNull.Value Then .NoTipoRecebimentoAceito = ParametroTerminalTEFDR.Item("No_TipoRecebimentoAceito") Else .NoTipoRecebimentoAceito = 0
                    If Not ParametroTerminalTEFDR.Item("Ds_Loja") Is DBNull.Value Then .DsLoja = ParametroTerminalTEFDR.Item("Ds_Loja") Else .DsLoja = String.Empty
                    If Not ParametroTerminalTEFDR.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ParametroTerminalTEFDR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                Return ParametroTerminalTEFBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even on the early Return inside Try; the connection is left
            ' untouched.
            If Not ParametroTerminalTEFDR Is Nothing Then ParametroTerminalTEFDR.Close()
        End Try

        Return Nothing
    End Function

#End Region 'Métodos Friends

#Region "Métodos Privados"

    ''' <summary>
    ''' Resolves the session user from usuarioVO through Contexto._obterUsuario first, so a failure
    ''' there surfaces before any method name is tested. Each of the five listed names yields True.
    ''' Any other name throws, so a misspelled name passed by a caller becomes a runtime error
    ''' instead of a silent False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permissao As Boolean = False

        Dim sessao As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                permissao = True

            Case "Incluir"
                permissao = True

            Case "Alterar"
                permissao = True

            Case "Excluir"
                permissao = True

            Case "Imprimir"
                permissao = True

            Case Else
                ' The message joins the unmatched method name with the support hint through a
                ' single format placeholder.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return permissao

    End Function

#End Region 'Métodos Privados

#Region "Eventos"
    ''' <summary>
    ''' Handlers take a single String argument, DsAndamento. Subscribers attach through WithEvents
    ''' or AddHandler on a ParametroTerminalTEFBP instance.
    ''' </summary>
    Public Event AndamentoParametroTerminalTEF(ByVal DsAndamento As String)

#End Region 'Eventos

End Class
