' Manages ColetaDeSangriaBO records together with the sangria rows linked to them and the
' bank-account entries they produce. Public methods open the shared BancoDeDados, check the user's
' ColetaDeSangria permission flag where they do, hand row work to the DAL or to each BO's own
' _incluir, _alterar or _excluir, and close the connection in Finally. Multi-step writes run
' inside a RequiresNew TransactionScope with the connection opened inside it, so every step
' commits at ts.Complete or none does. Helper BPs for sangrias, unregistered sangrias, bank
' balances and daily closing are built on demand from the same BancoDeDados and user, so they work
' on the connection already open. The Friend methods never open or close BDados, so callers must
' already hold it open.
Imports System.Transactions

Public Class ColetaDeSangriaBP

#Region "Atributos"

    'Atributos auxiliares
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user whose permission flags _acessoPermitido checks on each guarded call; it is also
    ''' handed to every helper BP this class creates.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtores"
    Sub New()
        ' The parameterless constructor always throws, so an instance must be created with a
        ' module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ColetaDeSangriaBP sem informar o módulo do Sistema")
    End Sub

    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
            ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets a BancoDeDados for that same module. The Select has no Case
        ' Else, so for any other value _BDados stays Nothing.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Contas_a_Pagar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contas_a_Pagar)
            Case Comum.Enumerador.ModuloSistema.Contas_a_Receber
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contas_a_Receber)
            Case Comum.Enumerador.ModuloSistema.Compras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras)
            Case Comum.Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendas)
            Case Comum.Enumerador.ModuloSistema.Sped
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sped)
            Case Comum.Enumerador.ModuloSistema.Balanca
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Balanca)
            Case Comum.Enumerador.ModuloSistema.Ordem_de_Servico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ordem_de_Servico)
            Case Comum.Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SAT)
            Case Comum.Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Caixa)
            Case Comum.Enumerador.ModuloSistema.Movimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Movimento)
            Case Comum.Enumerador.ModuloSistema.PAF_ECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PAF_ECF)
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Shares an existing BancoDeDados instead of creating one, so this BP and the caller use the
    ''' same connection and, inside a TransactionScope, the same transaction.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As Comum.UsuarioVO)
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

#Region "Metodos de acesso a dados"

    ''' <summary>
    ''' Each filter defaults to 0, or to Nothing for the date, and goes unchanged to the DAL, which
    ''' decides how those defaults filter. With no matching rows the result is an empty list, never
    ''' Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                     Optional ByVal NoColetaDeSangria As Integer = 0,
                                     Optional ByVal NoLanCcBancaria As Integer = 0,
                                     Optional ByVal DtColetaSangria As Date = Nothing) As List(Of ColetaDeSangriaBO)

        Dim dal = FabricaDeDados.FabricarColetaDeSangriaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim colObjetos As New List(Of ColetaDeSangriaBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dal._consultar(BDados, CdPessoaUsuaria, NoColetaDeSangria, NoLanCcBancaria, DtColetaSangria)

            ' Each row becomes one BO bound to BDados. Every NULL column maps to a default (0,
            ' empty string, the Date default value, False), so callers never receive DBNull.
            While dr.Read()

                Dim objeto As New ColetaDeSangriaBO(BDados)

                With objeto

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dr("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If
                    If Not dr("Dt_ColetaSangria") Is DBNull.Value Then
                        .DtColetaSangria = dr("Dt_ColetaSangria")
                    Else
                        .DtColetaSangria = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = dr("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = dr("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If Not dr("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                colObjetos.Add(objeto)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed and then the reader, both on success and on any exception,
            ' including a failed permission check.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return colObjetos

    End Function

    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef NoColetaDeSangria As Integer) As ColetaDeSangriaBO

        ' Comparing an Integer with Nothing means comparing it with 0, so this throws only when
        ' both keys are 0; one non-zero key is enough to run the query.
        If CdPessoaUsuaria = Nothing And NoColetaDeSangria = Nothing Then
            Throw New Exception("Erro na consulta da ColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarColetaDeSangriaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim objeto As ColetaDeSangriaBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dal._obter(BDados, CdPessoaUsuaria, NoColetaDeSangria)

            ' Only the first row is read. With no match the method returns Nothing rather than
            ' throwing.
            If dr.Read() Then
                objeto = New ColetaDeSangriaBO(BDados)
                With objeto

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dr("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If
                    If Not dr("Dt_ColetaSangria") Is DBNull.Value Then
                        .DtColetaSangria = dr("Dt_ColetaSangria")
                    Else
                        .DtColetaSangria = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = dr("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = dr("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If Not dr("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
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
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return objeto

    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados and always passes Nothing as
    ''' the date filter. The caller must already hold the connection open, for example inside its
    ''' own transaction; only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                                     Optional ByVal NoColetaDeSangria As Integer = 0,
                                     Optional ByVal NoLanCcBancaria As Integer = 0) As List(Of ColetaDeSangriaBO)

        Dim dal = FabricaDeDados.FabricarColetaDeSangriaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim colObjetos As New List(Of ColetaDeSangriaBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dal._consultar(BDados, CdPessoaUsuaria, NoColetaDeSangria, NoLanCcBancaria, Nothing)

            While dr.Read()

                Dim objeto As New ColetaDeSangriaBO(BDados)

                With objeto

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dr("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If
                    If Not dr("Dt_ColetaSangria") Is DBNull.Value Then
                        .DtColetaSangria = dr("Dt_ColetaSangria")
                    Else
                        .DtColetaSangria = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = dr("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = dr("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If Not dr("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                colObjetos.Add(objeto)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return colObjetos

    End Function
    ''' <summary>
    ''' Counterpart of Obter that leaves the connection as it finds it. It has the same both-zero
    ''' guard and returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef NoColetaDeSangria As Integer) As ColetaDeSangriaBO

        If CdPessoaUsuaria = Nothing And NoColetaDeSangria = Nothing Then
            Throw New Exception("Erro na consulta da ColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarColetaDeSangriaDAL
        Dim dr As Common.DbDataReader
        Dim objeto As ColetaDeSangriaBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = dal._obter(BDados, CdPessoaUsuaria, NoColetaDeSangria)

            If dr.Read() Then
                objeto = New ColetaDeSangriaBO(BDados)
                With objeto

                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = dr("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If
                    If Not dr("Dt_ColetaSangria") Is DBNull.Value Then
                        .DtColetaSangria = dr("Dt_ColetaSangria")
                    Else
                        .DtColetaSangria = Nothing
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr("No_ColetaDeSangria") Is DBNull.Value Then
                        .NoColetaDeSangria = dr("No_ColetaDeSangria")
                    Else
                        .NoColetaDeSangria = 0
                    End If
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then
                        .NoLanCcBancaria = dr("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                    If Not dr("Cd_TipoSangria") Is DBNull.Value Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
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
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return objeto


    End Function
    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is set and skips the others. The saves commit
    ''' together or not at all.
    ''' </summary>
    Public Sub Salvar(ByRef ColetaDeSangriaBO As List(Of ColetaDeSangriaBO))
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection opened for the permission check is closed and then reopened inside
            ' the scope, so it is opened while the ambient transaction exists.
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even if the caller is already inside one, so
            ' this work commits or rolls back independently of any outer scope.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each objeto In ColetaDeSangriaBO
                    If objeto.FoiAtualizado Then
                        With objeto
                            ' DefinirBDados points each BO at this BP's connection before _salvar,
                            ' so every write goes through the connection opened inside the scope.
                            .DefinirBDados(BDados)
                            ._salvar()
                        End With
                    End If
                Next

                ' Reached only if every _salvar succeeded. An exception leaves the Using without
                ' Complete, and disposing the scope rolls back. An empty list commits nothing.
                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using has disposed the scope, so the connection is closed once the
            ' transaction has committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object variant. It saves without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ColetaDeSangriaBO As ColetaDeSangriaBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ColetaDeSangriaBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an unsaved BO bound to BDados after the Incluir permission check. BDados is closed
    ''' again in Finally, so the BO comes back with its connection closed.
    ''' </summary>
    Public Function Novo() As ColetaDeSangriaBO
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ColetaDeSangriaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' Inserts outside any TransactionScope and returns the value from _incluir;
    ''' IncluirColetaDeSangria uses that value as the new NoColetaDeSangria.
    ''' </summary>
    Public Function Incluir(ByRef ColetaDeSangria As ColetaDeSangriaBO) As Integer
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            With ColetaDeSangria
                .DefinirBDados(BDados)
                Return ColetaDeSangria._incluir()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one BO after the Alterar permission check, without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ColetaDeSangria As ColetaDeSangriaBO)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            With ColetaDeSangria
                .DefinirBDados(BDados)
                ColetaDeSangria._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every BO in the list in one RequiresNew transaction. If any _excluir fails, the rows
    ''' already deleted are rolled back. Unlike Salvar, this does not filter on FoiAtualizado.
    ''' </summary>
    Public Sub Excluir(ByRef ColetaDeSangriaBO As List(Of ColetaDeSangriaBO),
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each objeto In ColetaDeSangriaBO
                    With objeto
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With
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
    ''' Single-object delete, using the same close-then-reopen order so the connection joins the new
    ''' transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ColetaDeSangriaBO As ColetaDeSangriaBO,
                       Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()


                With ColetaDeSangriaBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With

                ts.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
    ''' <summary>
    ''' Each call builds a new SangriaBP on this BP's BDados and user, so work done through it
    ''' shares the open connection and any ambient transaction.
    ''' </summary>
    Public Function _sangriaBP() As SangriaBP
        Return New SangriaBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Builds a new SangriaNaoRegistradaBP on the same connection and user each time it is called.
    ''' </summary>
    Public Function _sangriaNaoRegistradaBP() As SangriaNaoRegistradaBP
        Return New SangriaNaoRegistradaBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Builds a new ConBanBP on the same connection; used here to refresh a bank account's balance.
    ''' </summary>
    Public Function _conBanBP() As ConBanBP
        Return New ConBanBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Used in the shown code only to read the last managerial closing date, which is passed to the
    ''' balance refresh.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' Each listed operation name returns whether the user's flag for it (FlMColetaDeSangria_C,
    ''' _I, _A, _E) is "1"; Imprimir returns True. Any other name throws instead of returning
    ''' False, so a misspelled name fails loudly. Callers open BDados before calling, since the
    ''' user is looked up through it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim permitido As Boolean = False

        Dim UsuarioBP As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                ' The flags are compared as strings, so only exactly "1" grants access; any other
                ' value, including an empty one, denies it.
                permitido = UsuarioBP.FlMColetaDeSangriaC = "1"
            Case "Incluir"
                permitido = UsuarioBP.FlMColetaDeSangriaI = "1"
            Case "Alterar"
                permitido = UsuarioBP.FlMColetaDeSangriaA = "1"
            Case "Excluir"
                permitido = UsuarioBP.FlMColetaDeSangriaE = "1"
            Case "Imprimir"
                permitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return permitido

    End Function
#End Region

#Region "Metodos manipuladores"
    ''' <summary>
    ''' Opens BDados for the duration of the SangriaBP query. Finally still closes it after the
    ''' Return value has been computed.
    ''' </summary>
    Public Function ConsultarColetaSangria(CdPessoaUsuaria As Integer, NoColetaDeSangria As Integer, CdTipoSangria As Integer) As List(Of SangriaBO)

        Try

            BDados.AbrirConexao()
            Return _sangriaBP._consultarColetaSangria(CdPessoaUsuaria, NoColetaDeSangria, CdTipoSangria)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
    ''' <summary>
    ''' The whole flow runs in one RequiresNew transaction: insert the collection, link each sangria
    ''' to it, create a bank entry for their total, store that entry's number on the collection, and
    ''' refresh the account balance. Any failure rolls back all of it, including the sangria
    ''' updates.
    ''' </summary>
    Public Sub IncluirColetaDeSangria(ByVal ColetaDeSangriaBO As ColetaDeSangriaBO, ByVal LisSangriaBO As List(Of SangriaBO))
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Opened inside the scope, so every BO and helper BP below, which all share
                ' BDados, writes in the same transaction.
                BDados.AbrirConexao()

                Dim NoColetaDeSangria As Integer
                With ColetaDeSangriaBO
                    ' The number returned by _incluir is the key written onto each sangria below.
                    NoColetaDeSangria = ._incluir
                End With

                Dim SomaDasSangrias As Decimal = 0
                ' Example: sangrias of 100.00 and 250.50 add up to 350.50, which becomes the bank
                ' entry value. With an empty list the sum stays 0, and an entry of 0 is still
                ' created.
                For Each Sangria In LisSangriaBO
                    With Sangria
                        .CdPessoaUsuaria = ColetaDeSangriaBO.CdPessoaUsuaria
                        .CdCaixa = Sangria.CdCaixa
                        .CdSangria = Sangria.CdSangria
                        ' Every linked sangria gets CdTipoRecebimento 5 and a conferred value
                        ' equal to its recorded value, so a new collection starts with no
                        ' difference between the two.
                        .CdTipoRecebimento = 5
                        .CdTipoSangria = Sangria.CdTipoSangria
                        .DtEmissao = Sangria.DtEmissao
                        .VlSangria = Sangria.VlSangria
                        .VlConferenciaDeSangria = Sangria.VlSangria
                        .NoColetaDeSangria = NoColetaDeSangria

                        SomaDasSangrias += Sangria.VlSangria
                        ._alterar()
                    End With
                Next

                ' The bank, agency and account for the entry come from the user's
                ' ParametroColetaDeSangria row loaded by _consultar.
                Dim ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(BDados)
                With ParametroColetaDeSangriaBO
                    .CdPessoaUsuaria = ColetaDeSangriaBO.CdPessoaUsuaria
                    ._consultar()
                End With

                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                Dim NoLanCcBancaria As Integer
                With LanCcBancariaBO
                    ' The entry's user comes from Contexto.CdPessoaUsuaria, while the parameter
                    ' lookup and the balance refresh use the collection's CdPessoaUsuaria.
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .CdBanco = ParametroColetaDeSangriaBO.CdBanco
                    .CdAgencia = ParametroColetaDeSangriaBO.CdAgencia
                    .CdConta = ParametroColetaDeSangriaBO.CdConta
                    .CdTipoLanCCBancaria = 51
                    .IcConciliado = False
                    .DtLanPrevisto = ColetaDeSangriaBO.DtColetaSangria
                    .VlLancamento = SomaDasSangrias
                    ' Trim applied to an Integer first converts it to text, so the history text
                    ' ends with the number.
                    .DsHistorico = "COLETA SANGRIA - " & Trim(ColetaDeSangriaBO.NoColetaDeSangria)
                    .IcLancamentoFeitoPeloSistema = True
                    NoLanCcBancaria = ._incluir()
                End With

                ' The entry number is stored on the collection and saved; ExcluirColetaDeSangria
                ' later reads it to find and delete that entry.
                With ColetaDeSangriaBO
                    .NoLanCcBancaria = NoLanCcBancaria
                    ._alterar()
                End With

                ' Refreshes the balance of the account that received the entry, starting from the
                ' user's last managerial closing date. It runs last, after the insert in the same
                ' transaction.
                _conBanBP._AtualizaSaldoConBan(ColetaDeSangriaBO.CdPessoaUsuaria, ParametroColetaDeSangriaBO.CdBanco, ParametroColetaDeSangriaBO.CdAgencia, ParametroColetaDeSangriaBO.CdConta, _fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(ColetaDeSangriaBO.CdPessoaUsuaria))

                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Undoes IncluirColetaDeSangria in one transaction: detach the sangrias, delete the
    ''' collection, delete its bank entry, then refresh the account balance.
    ''' </summary>
    Public Sub ExcluirColetaDeSangria(ByVal ColetaDeSangriaBO As ColetaDeSangriaBO, ByVal LisSangriaBO As List(Of SangriaBO))
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                'Alterando o numero da coleta das sangrias que compoem
                For Each Sangria In LisSangriaBO
                    With Sangria
                        .CdPessoaUsuaria = ColetaDeSangriaBO.CdPessoaUsuaria
                        .CdCaixa = Sangria.CdCaixa
                        .CdSangria = Sangria.CdSangria
                        .CdTipoRecebimento = 5
                        .CdTipoSangria = Sangria.CdTipoSangria
                        .DtEmissao = Sangria.DtEmissao
                        .VlSangria = Sangria.VlSangria
                        ' Setting NoColetaDeSangria to 0 detaches each sangria from this
                        ' collection before the collection row is deleted.
                        .NoColetaDeSangria = 0
                        ._alterar()
                    End With
                Next

                'Excluindo a coleta
                With ColetaDeSangriaBO
                    .CdPessoaUsuaria = ColetaDeSangriaBO.CdPessoaUsuaria
                    .NoColetaDeSangria = ColetaDeSangriaBO.NoColetaDeSangria
                    ' _consultar runs on the key pair before _excluir; the NoLanCcBancaria read
                    ' below is whatever the object holds after that load.
                    ._consultar()
                    ._excluir()
                End With

                'Excluindo o lancamento no caixa bancario
                Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
                With LanCcBancariaBO
                    .CdPessoaUsuaria = Contexto.CdPessoaUsuaria
                    .NoLanCcBancaria = ColetaDeSangriaBO.NoLanCcBancaria
                    ' The entry is loaded before it is deleted, so its CdBanco, CdAgencia and
                    ' CdConta stay on the object for the balance refresh that follows.
                    ._consultar()
                    ._excluir()
                End With

                _conBanBP._AtualizaSaldoConBan(ColetaDeSangriaBO.CdPessoaUsuaria, LanCcBancariaBO.CdBanco, LanCcBancariaBO.CdAgencia, LanCcBancariaBO.CdConta, _fechamentoDiarioBP._obterDataDoUltimoFechamentoGerencial(ColetaDeSangriaBO.CdPessoaUsuaria))

                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Records a conference for a collection in its own transaction. Nothing assigns
    ''' NoLanCcBancaria here, so the conference is stored with 0, which IncluirEAlterarLanCcBancaria
    ''' treats as "no difference entry yet".
    ''' </summary>
    Public Sub IncluirConferenciaDeColetaDeSangria(CdPessoaUsuaria As Integer, NoColetaDeSangria As Integer, DtConferenciaDeColetaDeSangria As Date)
        Dim NoLanCcBancaria As Integer
        ' The BO is built before the connection is opened. It only holds BDados, and _incluir runs
        ' after AbrirConexao inside the scope.
        Dim ConferenciaDeColetaDeSangriaBO As New ConferenciaDeColetaDeSangriaBO(BDados)

        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ConferenciaDeColetaDeSangriaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoColetaDeSangria = NoColetaDeSangria
                    .DtConferenciaDeColetaDeSangria = DtConferenciaDeColetaDeSangria
                    .NoLanCcBancaria = NoLanCcBancaria
                    ._incluir()
                End With

                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Applies one conferred sangria value and then brings the collection's bank difference entry
    ''' into line, all in one transaction.
    ''' </summary>
    Public Sub IncluirAlterarConferenciaDeColetaDeSangria(CdPessoaUsuaria As Integer, NoColetaDeSangria As Integer, NoSangriaNaoRegistrada As Integer, DtEmissao As Date, CdSangria As Integer,
                                           CdTipoSangria As Integer, CdCaixa As Integer, VlConferenciaDeSangria As Decimal)
        Dim NoLanCcBancaria As Integer = 0
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' NoSangriaNaoRegistrada selects the case: 0 adjusts an existing registered
                ' sangria, -1 inserts a new unregistered one, and a positive value updates that
                ' unregistered sangria. A value below -1 changes no sangria but still re-syncs the
                ' entry below.
                If NoSangriaNaoRegistrada = 0 Then
                    ' Math.Round(x, 2) uses banker's rounding by default: 10.125 becomes 10.12 and
                    ' 10.135 becomes 10.14.
                    _sangriaBP._ajustarSangria(CdPessoaUsuaria, CdSangria, Math.Round(VlConferenciaDeSangria, 2))
                ElseIf NoSangriaNaoRegistrada = -1 Then
                    _sangriaNaoRegistradaBP._incluirSangriaNaoRegistrada(CdPessoaUsuaria, NoColetaDeSangria, DtEmissao, CdTipoSangria, 5, CdCaixa, Math.Round(VlConferenciaDeSangria, 2), 0)
                ElseIf NoSangriaNaoRegistrada > 0 Then
                    _sangriaNaoRegistradaBP._alterarSangriaNaoRegistrada(CdPessoaUsuaria, NoSangriaNaoRegistrada, DtEmissao, 5, CdCaixa, Math.Round(VlConferenciaDeSangria, 2), 0)
                End If


                Dim ConferenciaDeColetaDeSangriaBO As New ConferenciaDeColetaDeSangriaBO(BDados)
                With ConferenciaDeColetaDeSangriaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .NoColetaDeSangria = NoColetaDeSangria
                    ' Loads the conference for this collection to get the entry number stored by
                    ' an earlier call; IncluirConferenciaDeColetaDeSangria stores it as 0.
                    ._consultar()
                    NoLanCcBancaria = .NoLanCcBancaria
                End With

                ' The sums are read after the sangria change above, inside the same transaction,
                ' so they include it.
                Dim SangriaBO As SangriaBO = _sangriaBP._consultarSomaDaColeta(CdPessoaUsuaria, NoColetaDeSangria)
                NoLanCcBancaria = IncluirEAlterarLanCcBancaria(CdPessoaUsuaria, NoLanCcBancaria, DtEmissao, SangriaBO.SomaDeVlConferenciaDeSangria, SangriaBO.SomaDeVlSangria, NoColetaDeSangria)

                With ConferenciaDeColetaDeSangriaBO
                    ' A returned 0 means there is no entry and the difference was zero, so the
                    ' conference is left unchanged.
                    If NoLanCcBancaria > 0 Then
                        .NoLanCcBancaria = NoLanCcBancaria
                        ._alterar()
                    End If
                End With

                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Delegate Sub AndamentoColetaDeSangriaEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoColetaDeSangria As AndamentoColetaDeSangriaEventHandler
    ''' <summary>
    ''' Deletes a conference and, when it has one, its bank difference entry, both in one
    ''' transaction.
    ''' </summary>
    Public Sub ExcluirConferenciaDeColetaDeSangria(ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO)
        Try
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim LanCcBancariaBO As LanCcBancariaBO

                With ConferenciaDeColetaDeSangriaBO
                    .CdPessoaUsuaria = ConferenciaDeColetaDeSangriaBO.CdPessoaUsuaria
                    .NoColetaDeSangria = ConferenciaDeColetaDeSangriaBO.NoColetaDeSangria
                    ' _consultar before _excluir loads the conference's fields; NoLanCcBancaria
                    ' stays on the object after the delete and decides whether an entry is removed
                    ' below.
                    ._consultar()
                    ._excluir()
                End With

                LanCcBancariaBO = New LanCcBancariaBO(BDados)
                If ConferenciaDeColetaDeSangriaBO.NoLanCcBancaria > 0 Then
                    With LanCcBancariaBO
                        .CdPessoaUsuaria = ConferenciaDeColetaDeSangriaBO.CdPessoaUsuaria
                        .NoLanCcBancaria = ConferenciaDeColetaDeSangriaBO.NoLanCcBancaria
                        ._consultar()
                        ._excluir()
                    End With
                End If

                ts.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Keeps a single bank entry per conference equal to conferred minus recorded sangria: it
    ''' creates the entry when none exists and the difference is non-zero, updates an existing one,
    ''' and otherwise does nothing. It never opens BDados, so the caller must already hold it open.
    ''' </summary>
    Friend Function IncluirEAlterarLanCcBancaria(CdPessoaUsuaria As Integer, NoLanCcBancaria As Integer, DtConferenciaDeColetaDeSangria As Date, SomaDeVlConferenciaDeSangria As Decimal, SomaDeVlSangria As Decimal, NoColetaDeSangria As Integer) As Integer
        Dim LanCcBancariaBO As New LanCcBancariaBO(BDados)
        Dim ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(BDados)
        With ParametroColetaDeSangriaBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            ._consultar()
        End With

        ' Example: recorded 1000.00 and conferred 980.00 give -20.00 and entry type 49; conferred
        ' 1010.00 gives 10.00 and type 99. With no entry yet and a difference of 0, nothing is
        ' created and 0 is returned.
        If NoLanCcBancaria = 0 AndAlso SomaDeVlConferenciaDeSangria - SomaDeVlSangria <> 0 Then
            'É diferente e não foi incluido
            'inclui
            With LanCcBancariaBO
                ' A new entry takes its user from the loaded parameter row; the update branch
                ' below uses the CdPessoaUsuaria argument instead.
                .CdPessoaUsuaria = ParametroColetaDeSangriaBO.CdPessoaUsuaria
                .CdBanco = ParametroColetaDeSangriaBO.CdBanco
                .CdAgencia = ParametroColetaDeSangriaBO.CdAgencia
                .CdConta = ParametroColetaDeSangriaBO.CdConta
                .IcConciliado = False
                .DtLanPrevisto = DtConferenciaDeColetaDeSangria
                .VlLancamento = SomaDeVlConferenciaDeSangria - SomaDeVlSangria
                If .VlLancamento < 0 Then
                    .CdTipoLanCCBancaria = 49
                Else
                    .CdTipoLanCCBancaria = 99
                End If
                .IdLancamento = ""
                .DsHistorico = "CONFERENCIA COLETA SANGRIA " & NoColetaDeSangria.ToString
                .IcLancamentoFeitoPeloSistema = True
                NoLanCcBancaria = ._incluir()
            End With
        ElseIf NoLanCcBancaria > 0 Then
            'foi incluido
            'altera
            With LanCcBancariaBO
                ' An existing entry is always reloaded and updated, even when the difference is
                ' now 0. In that case it is kept with value 0 and type 99, not deleted.
                .CdPessoaUsuaria = CdPessoaUsuaria
                .NoLanCcBancaria = NoLanCcBancaria
                ._consultar()
                .VlLancamento = SomaDeVlConferenciaDeSangria - SomaDeVlSangria
                .IcColetaDeSangria = True
                If .VlLancamento < 0 Then

                    .CdTipoLanCCBancaria = 49

                Else

                    .CdTipoLanCCBancaria = 99

                End If
                ._alterar()
            End With
        Else
            'nada a fazer: não foi incluido e a diferença é zero
        End If
        ' Returns the existing or new entry number, or 0 when no entry exists.
        Return NoLanCcBancaria
    End Function
#End Region

End Class
