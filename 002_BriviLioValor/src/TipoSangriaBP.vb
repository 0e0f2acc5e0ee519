''' <summary>
''' Business-process layer for TipoSangria records: it holds one BancoDeDados object and the
''' caller's UsuarioVO, and sends every read and write through them. Reads ask FabricaDeDados for an
''' ITipoSangriaDAL, run its query over the shared BDados and copy each reader row into a
''' TipoSangriaBO, turning DBNull into zero, False or an empty string. Writes give each
''' TipoSangriaBO the same BDados and call its own _salvar, _incluir, _alterar or _excluir; saves
''' and deletes are wrapped in a new TransactionScope. Public methods open and close the connection
''' themselves, while the Friend _consultar and _obter leave that to the caller. Each operation
''' first passes through _acessoPermitido.
''' </summary>
Public Class TipoSangriaBP

    ''' <summary>
    ''' Database object shared by every query and handed to each TipoSangriaBO this class builds or
    ''' saves. It is set once by a constructor and afterwards only read, through the BDados
    ''' property.
    ''' </summary>
    Private _BDados As BancoDeDados


    ''' <summary>
    ''' User context passed to Contexto._obterUsuario on every permission check. It is stored as
    ''' given and never replaced after construction.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be made by naming a module or, inside the assembly,
    ''' by passing an existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoSangriaBP sem informar o módulo do Sistema")
    End Sub

    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados built for that same module value. A module
        ' not listed matches no Case, which leaves _BDados as Nothing while _usuarioVO is still
        ' stored.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BulltZ
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BulltZ, "")
            Case Comum.Enumerador.ModuloSistema.Buzios
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Buzios, "")
            Case Comum.Enumerador.ModuloSistema.Coraliz
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Coraliz, "")
            Case Comum.Enumerador.ModuloSistema.EstoqueZ
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstoqueZ, "")
            Case Comum.Enumerador.ModuloSistema.Floraliz
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Floraliz, "")
            Case Comum.Enumerador.ModuloSistema.Vitally
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vitally, "")
            Case Comum.Enumerador.ModuloSistema.ValorBackOffice
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorBackOffice, "")
            Case Comum.Enumerador.ModuloSistema.Sincronizador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sincronizador, "")
            Case Comum.Enumerador.ModuloSistema.Faturacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Faturacao, "")
            Case Comum.Enumerador.ModuloSistema.BackupPostgre
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackupPostgre, "")
            Case Comum.Enumerador.ModuloSistema.Atendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Atendimento, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of creating one, so this instance
    ''' shares the caller's database object. It pairs with the Friend _consultar and _obter, which
    ''' never open or close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method in this class reaches the database through this property rather than through
    ''' the field.
    ''' </summary>
    ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property


    ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTipoSangria(ByVal DsAndamento As String)


    'Metodos
    Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                       Optional ByVal CdTipoSangria As Integer = 0,
                       Optional ByVal NmTipoSangria As String = "",
                       Optional ByVal IcAtivo As Integer = -1) As List(Of TipoSangriaBO)

        ' The filters go straight to the DAL. The defaults 0, empty string and -1 are what gets
        ' sent when the caller gives no filter. When no row matches, the result is an empty list,
        ' not Nothing.
        Dim TipoSangriaDAL As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim colTipoSangria As New List(Of TipoSangriaBO)
        Try
            ' The connection is opened before the permission check, because _acessoPermitido looks
            ' the user up through BDados. The Finally block closes it on every path, including a
            ' denied check.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is consumed while the connection is still open. Every row is copied into
            ' objects before the connection and reader are released, so the returned list depends
            ' on neither.
            dr = TipoSangriaDAL._consultar(BDados,
                                           CdPessoaUsuaria,
                                           CdTipoSangria,
                                           NmTipoSangria,
                                           IcAtivo)

            ' Reads until the reader is exhausted; zero rows leave the list empty.
            Do While dr.Read
                ' Each row gets a new object bound to this class's BDados, so later saves from
                ' that object go through the same database object.
                Dim TipoSangriaBO As New TipoSangriaBO(BDados)

                With TipoSangriaBO

                    ' Every column follows one pattern. A DBNull becomes 0 for codes and numbers,
                    ' String.Empty for text and False for Ic_ flags; any other value is assigned
                    ' with implicit conversion to the property's type. Example: a row with
                    ' Cd_Banco NULL and Cd_Agencia 12 gives CdBanco 0 and CdAgencia 12.
                    If Not (dr("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = dr("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not (dr("Cd_Banco") Is DBNull.Value) Then
                        .CdBanco = dr("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not (dr("Cd_Conta") Is DBNull.Value) Then
                        .CdConta = dr("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If

                    If Not (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (dr("Cd_TipoSangria") Is DBNull.Value) Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If

                    If Not (dr("Ds_Identificacao") Is DBNull.Value) Then
                        .DsIdentificacao = dr("Ds_Identificacao")
                    Else
                        .DsIdentificacao = String.Empty
                    End If

                    ' Ic_ columns default to False when NULL, so a NULL Ic_Ativo reads the same as
                    ' an inactive record.
                    If Not (dr("Ic_Ativo") Is DBNull.Value) Then
                        .IcAtivo = dr("Ic_Ativo")
                    Else
                        .IcAtivo = False
                    End If

                    If Not (dr("Ic_ExigirIdentificacao") Is DBNull.Value) Then
                        .IcExigirIdentificacao = dr("Ic_ExigirIdentificacao")
                    Else
                        .IcExigirIdentificacao = False
                    End If

                    If Not (dr("Ic_PermitidoCheque") Is DBNull.Value) Then
                        .IcPermitidoCheque = dr("Ic_PermitidoCheque")
                    Else
                        .IcPermitidoCheque = False
                    End If

                    If Not (dr("Ic_PermitidoEspecie") Is DBNull.Value) Then
                        .IcPermitidoEspecie = dr("Ic_PermitidoEspecie")
                    Else
                        .IcPermitidoEspecie = False
                    End If

                    If Not (dr("Ic_PermitidoRecebiveis") Is DBNull.Value) Then
                        .IcPermitidoRecebiveis = dr("Ic_PermitidoRecebiveis")
                    Else
                        .IcPermitidoRecebiveis = False
                    End If

                    If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (dr("Nm_TipoSangria") Is DBNull.Value) Then
                        .NmTipoSangria = dr("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If

                    If Not (dr("No_DestinoValoresEmEspecie") Is DBNull.Value) Then
                        .NoDestinoValoresEmEspecie = dr("No_DestinoValoresEmEspecie")
                    Else
                        .NoDestinoValoresEmEspecie = 0
                    End If

                    If Not (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0

                    End If

                End With

                colTipoSangria.Add(TipoSangriaBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally

            ' Runs on success and on failure, so this method never leaves its connection open. dr
            ' is checked for Nothing because an exception before the DAL call leaves it
            ' unassigned.
            BDados.FecharConexao()

            If Not (dr Is Nothing) Then
                dr.Close()
            End If

        End Try

        ' The list is returned only after Finally has closed both the connection and the reader.
        Return colTipoSangria

    End Function

    ''' <summary>
    ''' At least one code must be non-zero. Example: (0,0) throws before any database work, while
    ''' (0,7) or (3,0) go on to the DAL. Only the reader's first row is mapped, and the result is
    ''' Nothing when there is no row.
    ''' </summary>
    Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoSangria As Int32) As TipoSangriaBO
        ' And evaluates both comparisons, and the exception is raised only when both codes are
        ' zero.
        If (CdPessoaUsuaria = 0 And CdTipoSangria = 0) Then
            Throw New Exception("Erro na consulta da TipoSangria, não foi informado o código para pesquisa")
        End If

        Dim TipoSangriaDAL As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim dr As Common.DbDataReader

        Dim TipoSangriaBO As TipoSangriaBO = Nothing
        Try
            ' Opened before the permission check for the same reason as in Consultar, and closed
            ' in Finally on every path.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoSangriaDAL._obter(BDados,
                                       CdPessoaUsuaria,
                                       CdTipoSangria)

            ' An If rather than a loop, so any rows after the first are ignored.
            If dr.Read Then
                TipoSangriaBO = New TipoSangriaBO(BDados)

                With TipoSangriaBO

                    If Not (dr("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = dr("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not (dr("Cd_Banco") Is DBNull.Value) Then
                        .CdBanco = dr("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not (dr("Cd_Conta") Is DBNull.Value) Then
                        .CdConta = dr("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If

                    If Not (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (dr("Cd_TipoSangria") Is DBNull.Value) Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If

                    If Not (dr("Ds_Identificacao") Is DBNull.Value) Then
                        .DsIdentificacao = dr("Ds_Identificacao")
                    Else
                        .DsIdentificacao = String.Empty
                    End If

                    If Not (dr("Ic_Ativo") Is DBNull.Value) Then
                        .IcAtivo = dr("Ic_Ativo")
                    Else
                        .IcAtivo = False
                    End If

                    If Not (dr("Ic_ExigirIdentificacao") Is DBNull.Value) Then
                        .IcExigirIdentificacao = dr("Ic_ExigirIdentificacao")
                    Else
                        .IcExigirIdentificacao = False
                    End If

                    If Not (dr("Ic_PermitidoCheque") Is DBNull.Value) Then
                        .IcPermitidoCheque = dr("Ic_PermitidoCheque")
                    Else
                        .IcPermitidoCheque = False
                    End If

                    If Not (dr("Ic_PermitidoEspecie") Is DBNull.Value) Then
                        .IcPermitidoEspecie = dr("Ic_PermitidoEspecie")
                    Else
                        .IcPermitidoEspecie = False
                    End If

                    If Not (dr("Ic_PermitidoRecebiveis") Is DBNull.Value) Then
                        .IcPermitidoRecebiveis = dr("Ic_PermitidoRecebiveis")
                    Else
                        .IcPermitidoRecebiveis = False
                    End If

                    If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (dr("Nm_TipoSangria") Is DBNull.Value) Then
                        .NmTipoSangria = dr("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If

                    If Not (dr("No_DestinoValoresEmEspecie") Is DBNull.Value) Then
                        .NoDestinoValoresEmEspecie = dr("No_DestinoValoresEmEspecie")
                    Else
                        .NoDestinoValoresEmEspecie = 0
                    End If

                    If Not (dr("No_CheckSum") Is DBNull.Value) Then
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

            If Not (dr Is Nothing) Then
                dr.Close()
            End If

        End Try

        ' Nothing here means no row matched, so callers must check before using the result.
        Return TipoSangriaBO

    End Function

    ''' <summary>
    ''' Same query and row mapping as Consultar, but this method neither opens nor closes the
    ''' connection. The caller controls the connection's lifetime and can run this among its own
    ''' calls on the same BDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal CdTipoSangria As Integer = 0,
                               Optional ByVal NmTipoSangria As String = "",
                               Optional ByVal IcAtivo As Integer = -1) As List(Of TipoSangriaBO)

        Dim TipoSangriaDAL As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim dr As Common.DbDataReader = Nothing

        Dim colTipoSangria As New List(Of TipoSangriaBO)

        Try

            ' The permission check also goes through BDados, so it too runs on whatever connection
            ' state the caller left.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoSangriaDAL._consultar(BDados,
                                           CdPessoaUsuaria,
                                           CdTipoSangria,
                                           NmTipoSangria,
                                           IcAtivo)

            ' Same DBNull defaults as Consultar: 0 for codes and numbers, String.Empty for text,
            ' False for Ic_ flags.
            Do While dr.Read
                Dim TipoSangriaBO As New TipoSangriaBO(BDados)

                With TipoSangriaBO

                    If Not (dr("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = dr("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not (dr("Cd_Banco") Is DBNull.Value) Then
                        .CdBanco = dr("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not (dr("Cd_Conta") Is DBNull.Value) Then
                        .CdConta = dr("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If

                    If Not (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (dr("Cd_TipoSangria") Is DBNull.Value) Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If

                    If Not (dr("Ds_Identificacao") Is DBNull.Value) Then
                        .DsIdentificacao = dr("Ds_Identificacao")
                    Else
                        .DsIdentificacao = String.Empty
                    End If

                    If Not (dr("Ic_Ativo") Is DBNull.Value) Then
                        .IcAtivo = dr("Ic_Ativo")
                    Else
                        .IcAtivo = False
                    End If

                    If Not (dr("Ic_ExigirIdentificacao") Is DBNull.Value) Then
                        .IcExigirIdentificacao = dr("Ic_ExigirIdentificacao")
                    Else
                        .IcExigirIdentificacao = False
                    End If

                    If Not (dr("Ic_PermitidoCheque") Is DBNull.Value) Then
                        .IcPermitidoCheque = dr("Ic_PermitidoCheque")
                    Else
                        .IcPermitidoCheque = False
                    End If

                    If Not (dr("Ic_PermitidoEspecie") Is DBNull.Value) Then 'Permite Moeda "Especie"
                        .IcPermitidoEspecie = dr("Ic_PermitidoEspecie")
                    Else
                        .IcPermitidoEspecie = False
                    End If

                    If Not (dr("Ic_PermitidoRecebiveis") Is DBNull.Value) Then
                        .IcPermitidoRecebiveis = dr("Ic_PermitidoRecebiveis")
                    Else
                        .IcPermitidoRecebiveis = False
                    End If

                    If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (dr("Nm_TipoSangria") Is DBNull.Value) Then
                        .NmTipoSangria = dr("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If

                    If Not (dr("No_DestinoValoresEmEspecie") Is DBNull.Value) Then
                        .NoDestinoValoresEmEspecie = dr("No_DestinoValoresEmEspecie")
                    Else
                        .NoDestinoValoresEmEspecie = 0
                    End If

                    If Not (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0

                    End If

                End With

                colTipoSangria.Add(TipoSangriaBO)

            Loop

        Catch ex As Exception
            Throw ex

        Finally
            ' Only the reader is closed here; the connection stays as the caller had it.
            If Not (dr Is Nothing) Then
                dr.Close()
            End If

        End Try

        Return colTipoSangria

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It keeps the same (0,0) rule and first-row mapping and leaves
    ''' the connection untouched for the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTipoSangria As Int32) As TipoSangriaBO

        If (CdPessoaUsuaria = 0 And CdTipoSangria = 0) Then
            Throw New Exception("Erro na consulta da TipoSangria, não foi informado o código para pesquisa")
        End If

        Dim TipoSangriaDAL As ITipoSangriaDAL = FabricaDeDados.FabricarTipoSangriaDAL
        Dim dr As Common.DbDataReader

        Dim TipoSangriaBO As TipoSangriaBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = TipoSangriaDAL._obter(BDados,
                                       CdPessoaUsuaria,
                                       CdTipoSangria)

            ' Extra rows beyond the first are ignored, as in Obter.
            If dr.Read Then
                TipoSangriaBO = New TipoSangriaBO(BDados)

                With TipoSangriaBO

                    If Not (dr("Cd_Agencia") Is DBNull.Value) Then
                        .CdAgencia = dr("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If

                    If Not (dr("Cd_Banco") Is DBNull.Value) Then
                        .CdBanco = dr("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If

                    If Not (dr("Cd_Conta") Is DBNull.Value) Then
                        .CdConta = dr("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If

                    If Not (dr("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (dr("Cd_TipoSangria") Is DBNull.Value) Then
                        .CdTipoSangria = dr("Cd_TipoSangria")
                    Else
                        .CdTipoSangria = 0
                    End If

                    If Not (dr("Ds_Identificacao") Is DBNull.Value) Then
                        .DsIdentificacao = dr("Ds_Identificacao")
                    Else
                        .DsIdentificacao = String.Empty
                    End If

                    If Not (dr("Ic_Ativo") Is DBNull.Value) Then
                        .IcAtivo = dr("Ic_Ativo")
                    Else
                        .IcAtivo = False
                    End If

                    If Not (dr("Ic_ExigirIdentificacao") Is DBNull.Value) Then
                        .IcExigirIdentificacao = dr("Ic_ExigirIdentificacao")
                    Else
                        .IcExigirIdentificacao = False
                    End If

                    If Not (dr("Ic_PermitidoCheque") Is DBNull.Value) Then
                        .IcPermitidoCheque = dr("Ic_PermitidoCheque")
                    Else
                        .IcPermitidoCheque = False
                    End If

                    If Not (dr("Ic_PermitidoEspecie") Is DBNull.Value) Then
                        .IcPermitidoEspecie = dr("Ic_PermitidoEspecie")
                    Else
                        .IcPermitidoEspecie = False
                    End If

                    If Not (dr("Ic_PermitidoRecebiveis") Is DBNull.Value) Then
                        .IcPermitidoRecebiveis = dr("Ic_PermitidoRecebiveis")
                    Else
                        .IcPermitidoRecebiveis = False
                    End If

                    If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (dr("Nm_TipoSangria") Is DBNull.Value) Then
                        .NmTipoSangria = dr("Nm_TipoSangria")
                    Else
                        .NmTipoSangria = String.Empty
                    End If

                    If Not (dr("No_DestinoValoresEmEspecie") Is DBNull.Value) Then
                        .NoDestinoValoresEmEspecie = dr("No_DestinoValoresEmEspecie")
                    Else
                        .NoDestinoValoresEmEspecie = 0
                    End If

                    If Not (dr("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex

        Finally
            If Not (dr Is Nothing) Then
                dr.Close()
            End If

        End Try

        ' Nothing when the reader had no row.
        Return TipoSangriaBO

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction. An empty
    ''' list, or one with no changed items, simply completes a transaction with no writes.
    ''' </summary>
    Sub Salvar(ByRef TipoSangriaBO As List(Of TipoSangriaBO))
        Try
            ' This first connection serves only the permission check and is closed again before
            ' the transaction starts.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so the connection is reopened inside the TransactionScope below. A
            ' connection opened inside the scope enlists in its transaction; one opened before it
            ' does not.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has one.
            ' These saves therefore commit or roll back independently of any outer scope.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each TipoSangria In TipoSangriaBO
                    If TipoSangria.FoiAtualizado Then

                        ' Each item is pointed at this class's BDados before saving. Items built
                        ' with another BancoDeDados still write through the connection opened in
                        ' this scope.
                        TipoSangria.DefinirBDados(BDados)
                        TipoSangria._salvar()

                    End If
                Next

                ' Reached only if every _salvar succeeded. If one throws, leaving the Using
                ' without Complete rolls back the saves already made in this loop.
                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally
            ' Closes the connection in every case, including after the Using block has already
            ' ended.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-item form of Salvar, with the same open, check and close order and a new transaction.
    ''' It saves the object without looking at FoiAtualizado.
    ''' </summary>
    Sub Salvar(ByRef TipoSangriaBO As TipoSangriaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoSangriaBO.DefinirBDados(BDados)
                ' If _salvar throws, Complete is skipped and the scope rolls the write back when
                ' the Using ends.
                TipoSangriaBO._salvar()

                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, then returns a fresh TipoSangriaBO bound to BDados. Nothing
    ''' is written to the database.
    ''' </summary>
    Function Novo() As TipoSangriaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoSangriaBO(BDados)
        Catch ex As Exception

            Throw ex

        Finally
            ' Runs after the return value is built, so the connection is closed before the caller
            ' receives the new object.
            BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer _incluir gives back. Unlike Salvar and Excluir, no TransactionScope
    ''' is created here, so the insert joins a transaction only if the caller already has an ambient
    ''' one.
    ''' </summary>
    Function Incluir(ByRef TipoSangria As TipoSangriaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoSangria.DefinirBDados(BDados)
            Return TipoSangria._incluir()
        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Follows the same order as Incluir: permission check, bind the object to BDados, call its
    ''' _alterar. There is no transaction of its own.
    ''' </summary>
    Sub Alterar(ByRef TipoSangria As TipoSangriaBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoSangria.DefinirBDados(BDados)
            TipoSangria._alterar()

        Catch ex As Exception
            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' The first failing _excluir stops the loop, and the whole batch rolls back.
    ''' </summary>
    Sub Excluir(ByRef TipoSangriaBO As List(Of TipoSangriaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' As in Salvar, the connection is reopened inside the scope so it takes part in this
            ' transaction.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each TipoSangria In TipoSangriaBO
                    TipoSangria.DefinirBDados(BDados)
                    TipoSangria._excluir()
                Next

                ' Reached only after every item was deleted; without it, disposing the scope
                ' undoes the deletes.
                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete with the same permission check and a new transaction of its own.
    ''' </summary>
    Sub Excluir(ByRef TipoSangriaBO As TipoSangriaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                TipoSangriaBO.DefinirBDados(BDados)
                ' A failure here skips Complete, so the delete is rolled back when the Using ends.
                TipoSangriaBO._excluir()

                Transacao.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally
            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Looks up the current user, then maps the operation name to a permission. Each of Consultar,
    ''' Incluir, Alterar, Excluir and Imprimir yields True, and any other name throws. Example:
    ''' "Alterar" returns True, while "Salvar" raises ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Looked up through BDados on every call. The public methods open the connection before
        ' reaching this line, and the Friend ones rely on the caller's connection.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"

                acessoPermitido = True

            Case "Incluir"

                acessoPermitido = True

            Case "Alterar"

                acessoPermitido = True

            Case "Excluir"

                acessoPermitido = True

            Case "Imprimir"

                acessoPermitido = True

            ' An unknown name is raised as an error rather than returned as a denial, so a
            ' mistyped method name in a caller surfaces as an exception.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        ' For every name that reaches this line, the value is True.
        Return acessoPermitido

    End Function



End Class
