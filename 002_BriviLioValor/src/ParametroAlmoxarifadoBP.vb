' Business-layer access to almoxarifado parameter records. It reads them through an
' IParametroAlmoxarifadoDAL obtained from FabricaDeDados and maps each reader row into a
' ParametroAlmoxarifadoBO. For writes it hands the BOs back to their own _salvar, _incluir,
' _alterar and _excluir. Each public query or write method opens the shared BancoDeDados held in
' _BDados, runs _acessoPermitido, does its work and closes the connection in Finally, while the
' Friend _consultar and _obter leave opening and closing to a caller that already holds the
' connection. The save and delete methods close the connection after the permission check and
' reopen it inside a TransactionScope with RequiresNew, so their writes run under one transaction
' that is completed only if every call returns.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' DocType: CLASS
''' </summary>
Public Class ParametroAlmoxarifadoBP

#Region "Atributos"

    ''' <summary>
    ''' Database wrapper shared by every method here and passed to the DAL, to
    ''' Contexto._obterUsuario and to each BO. Only the constructors assign it; no method replaces
    ''' it afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario during each permission check, kept exactly as received
    ''' from the constructor.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so an instance can only come from the
    ''' constructors that supply a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroAlmoxarifadoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module. Each listed case passes that same module and an
    ''' empty second argument, and a value matching none of the cases leaves _BDados as Nothing. The
    ''' user is stored whatever the module.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Comum
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comum, "")
            Case Comum.Enumerador.ModuloSistema.Validacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Validacao, "")
            Case Comum.Enumerador.ModuloSistema.Vendedor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendedor, "")
            Case Comum.Enumerador.ModuloSistema.Operador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Operador, "")
            Case Comum.Enumerador.ModuloSistema.Agricola
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Agricola, "")
            Case Comum.Enumerador.ModuloSistema.ValorGestao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestao, "")
            Case Comum.Enumerador.ModuloSistema.ValorGestaoWeb
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestaoWeb, "")
            Case Comum.Enumerador.ModuloSistema.ValorCte_Nfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCte_Nfe, "")
            Case Comum.Enumerador.ModuloSistema.ValorGestaoIntegrador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorGestaoIntegrador, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Assembly-internal constructor that reuses a BancoDeDados built elsewhere instead of creating
    ''' one, so this object and its caller work against the same wrapper and connection state.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Read-only accessor through which all methods here reach _BDados; outside callers can use it
    ''' to share the same wrapper with another object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO

        End Get
    End Property

#End Region

#Region "Eventos"

    Public Event AndamentoParametroAlmoxarifado(ByVal DsAndamento As String)

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Returns each row the DAL's _consultar yields for the given filters, as a new list of BOs.
    ''' Omitted Integer arguments arrive as 0, because Nothing converts to zero for Integer, and are
    ''' passed to the DAL unchanged. The permission check runs after the connection is opened, and a
    ''' query with no rows gives an empty list rather than Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAlmoxarifadoCompraInsumo As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoCompraRevenda As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoEntradaProducao As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoSaidaInsumoProducao As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoVendaCfOuNfce As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoVendaNfe As Integer = Nothing,
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                              Optional ByVal IcSincronizado As Integer = Nothing) As List(Of ParametroAlmoxarifadoBO)
        ' The DAL is obtained from the factory on each call; this class keeps no DAL field.
        Dim ParametroAlmoxarifadoDAL As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
        Dim rs As DbDataReader = Nothing
        Dim ParametroAlmoxarifadoBOLista As New List(Of ParametroAlmoxarifadoBO)

        Try

            ' Opened before _acessoPermitido, which passes this same BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader is kept in rs so Finally can close it even when mapping a row fails part
            ' way through.
            rs = ParametroAlmoxarifadoDAL._consultar(BDados,
                                                        CdAlmoxarifadoCompraInsumo,
                                                        CdAlmoxarifadoCompraRevenda,
                                                        CdAlmoxarifadoEntradaProducao,
                                                        CdAlmoxarifadoSaidaInsumoProducao,
                                                        CdAlmoxarifadoVendaCfOuNfce,
                                                        CdAlmoxarifadoVendaNfe,
                                                        CdPessoaUsuaria,
                                                        IcSincronizado)

            Do While (rs.Read())

                ' Each BO is constructed with the shared BDados, so later work through it uses
                ' this wrapper.
                Dim ParametroAlmoxarifadoBO As New ParametroAlmoxarifadoBO(BDados)

                ' Each column is read with a DBNull check: NULL integer columns map to 0 and NULL
                ' name columns to String.Empty. For example, a row with Cd_AlmoxarifadoVendaNfe
                ' NULL and Nm_AlmoxarifadoVendaNfe NULL gives CdAlmoxarifadoVendaNfe = 0 and
                ' NmAlmoxarifadoVendaNfe = "". A stored 0 and a NULL therefore look the same after
                ' mapping.
                With ParametroAlmoxarifadoBO

                    'Inicializar campos 
                    If Not rs("Cd_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraInsumo = CInt(rs("Cd_AlmoxarifadoCompraInsumo"))
                    Else
                        .CdAlmoxarifadoCompraInsumo = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraRevenda = CInt(rs("Cd_AlmoxarifadoCompraRevenda"))
                    Else
                        .CdAlmoxarifadoCompraRevenda = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoEntradaProducao = CInt(rs("Cd_AlmoxarifadoEntradaProducao"))
                    Else
                        .CdAlmoxarifadoEntradaProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoSaidaInsumoProducao = CInt(rs("Cd_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .CdAlmoxarifadoSaidaInsumoProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaCfOuNfce = CInt(rs("Cd_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .CdAlmoxarifadoVendaCfOuNfce = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaNfe = CInt(rs("Cd_AlmoxarifadoVendaNfe"))
                    Else
                        .CdAlmoxarifadoVendaNfe = 0
                    End If
                    If Not rs("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(rs("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rs("Ic_Sincronizado") Is DBNull.Value Then
                        ' Ic_Sincronizado is converted with CInt like the codes, with 0 for NULL.
                        .IcSincronizado = CInt(rs("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = 0
                    End If
                    ' Name columns are converted with CStr, and NULL becomes String.Empty.
                    If Not rs("Nm_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraInsumo = CStr(rs("Nm_AlmoxarifadoCompraInsumo"))
                    Else
                        .NmAlmoxarifadoCompraInsumo = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraRevenda = CStr(rs("Nm_AlmoxarifadoCompraRevenda"))
                    Else
                        .NmAlmoxarifadoCompraRevenda = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoEntradaProducao = CStr(rs("Nm_AlmoxarifadoEntradaProducao"))
                    Else
                        .NmAlmoxarifadoEntradaProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoSaidaInsumoProducao = CStr(rs("Nm_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .NmAlmoxarifadoSaidaInsumoProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaCfOuNfce = CStr(rs("Nm_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .NmAlmoxarifadoVendaCfOuNfce = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaNfe = CStr(rs("Nm_AlmoxarifadoVendaNfe"))
                    Else
                        .NmAlmoxarifadoVendaNfe = String.Empty
                    End If
                    If Not rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(rs("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Added only after all columns are mapped, so a conversion failure keeps the row
                ' out of the list and leaves through the Catch.
                ParametroAlmoxarifadoBOLista.Add(ParametroAlmoxarifadoBO)

            Loop

        Catch ex As Exception
            ' Any failure is rethrown to the caller after Finally runs; nothing is swallowed here.
            Throw ex
        Finally
            ' Runs on success and on failure. It closes the connection and then the reader if one
            ' was obtained; rs stays Nothing when the failure came before the DAL call, such as a
            ' refused permission.
            BDados.FecharConexao()

            If Not rs Is Nothing Then
                rs.Close()
            End If
        End Try

        ' An empty list when the reader had no rows.
        Return ParametroAlmoxarifadoBOLista

    End Function

    ''' <summary>
    ''' Looks up the record for one CdPessoaUsuaria. Because Integer Nothing equals 0, a code of 0
    ''' throws before any connection is opened. Only the first row of the reader is read, and when
    ''' there is none the result is Nothing, so callers must check for it.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroAlmoxarifadoBO
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroAlmoxarifado, não foi informado o código para pesquisa")
        End If

        Dim ParametroAlmoxarifadoDAL As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
        Dim rs As DbDataReader = Nothing
        Dim ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO = Nothing

        Try

            ' Opened only after the zero check has passed, so a rejected argument never opens a
            ' connection.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Only CdPessoaUsuaria goes to the DAL's _obter; every column of the matching row is
            ' mapped below.
            rs = ParametroAlmoxarifadoDAL._obter(BDados, CdPessoaUsuaria)

            ' Read is called once, so any further row the DAL returns is ignored.
            If rs.Read() Then
                ParametroAlmoxarifadoBO = New ParametroAlmoxarifadoBO(BDados)
                ' Same mapping as Consultar, with 0 for NULL integers and String.Empty for NULL
                ' names. A column change has to be repeated in all four mapping blocks of this
                ' class.
                With ParametroAlmoxarifadoBO

                    'Inicializar campos 
                    If Not rs("Cd_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraInsumo = CInt(rs("Cd_AlmoxarifadoCompraInsumo"))
                    Else
                        .CdAlmoxarifadoCompraInsumo = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraRevenda = CInt(rs("Cd_AlmoxarifadoCompraRevenda"))
                    Else
                        .CdAlmoxarifadoCompraRevenda = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoEntradaProducao = CInt(rs("Cd_AlmoxarifadoEntradaProducao"))
                    Else
                        .CdAlmoxarifadoEntradaProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoSaidaInsumoProducao = CInt(rs("Cd_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .CdAlmoxarifadoSaidaInsumoProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaCfOuNfce = CInt(rs("Cd_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .CdAlmoxarifadoVendaCfOuNfce = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaNfe = CInt(rs("Cd_AlmoxarifadoVendaNfe"))
                    Else
                        .CdAlmoxarifadoVendaNfe = 0
                    End If
                    If Not rs("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(rs("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rs("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CInt(rs("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraInsumo = CStr(rs("Nm_AlmoxarifadoCompraInsumo"))
                    Else
                        .NmAlmoxarifadoCompraInsumo = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraRevenda = CStr(rs("Nm_AlmoxarifadoCompraRevenda"))
                    Else
                        .NmAlmoxarifadoCompraRevenda = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoEntradaProducao = CStr(rs("Nm_AlmoxarifadoEntradaProducao"))
                    Else
                        .NmAlmoxarifadoEntradaProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoSaidaInsumoProducao = CStr(rs("Nm_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .NmAlmoxarifadoSaidaInsumoProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaCfOuNfce = CStr(rs("Nm_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .NmAlmoxarifadoVendaCfOuNfce = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaNfe = CStr(rs("Nm_AlmoxarifadoVendaNfe"))
                    Else
                        .NmAlmoxarifadoVendaNfe = String.Empty
                    End If
                    If Not rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(rs("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection and the reader whether or not a row was found.
            BDados.FecharConexao()

            If Not rs Is Nothing Then
                rs.Close()
            End If
        End Try

        ' Nothing when no row matched.
        Return ParametroAlmoxarifadoBO
    End Function

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Friend variant of Consultar for callers in the same assembly that already manage BDados. It
    ''' neither opens nor closes the connection and relies on the caller to have opened it and to
    ''' close it afterwards. Filters, permission check and row mapping match Consultar.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAlmoxarifadoCompraInsumo As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoCompraRevenda As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoEntradaProducao As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoSaidaInsumoProducao As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoVendaCfOuNfce As Integer = Nothing,
                              Optional ByVal CdAlmoxarifadoVendaNfe As Integer = Nothing,
                              Optional ByVal CdPessoaUsuaria As Integer = Nothing,
                              Optional ByVal IcSincronizado As Integer = Nothing) As List(Of ParametroAlmoxarifadoBO)
        Dim ParametroAlmoxarifadoDAL As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
        Dim rs As DbDataReader = Nothing
        Dim ParametroAlmoxarifadoBOLista As New List(Of ParametroAlmoxarifadoBO)

        Try


            ' The permission check still runs, using the caller's BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rs = ParametroAlmoxarifadoDAL._consultar(BDados,
                                                        CdAlmoxarifadoCompraInsumo,
                                                        CdAlmoxarifadoCompraRevenda,
                                                        CdAlmoxarifadoEntradaProducao,
                                                        CdAlmoxarifadoSaidaInsumoProducao,
                                                        CdAlmoxarifadoVendaCfOuNfce,
                                                        CdAlmoxarifadoVendaNfe,
                                                        CdPessoaUsuaria,
                                                        IcSincronizado)

            Do While (rs.Read())

                Dim ParametroAlmoxarifadoBO As New ParametroAlmoxarifadoBO(BDados)

                ' Column mapping identical to Consultar, with 0 and String.Empty for NULL.
                With ParametroAlmoxarifadoBO

                    'Inicializar campos 
                    If Not rs("Cd_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraInsumo = CInt(rs("Cd_AlmoxarifadoCompraInsumo"))
                    Else
                        .CdAlmoxarifadoCompraInsumo = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraRevenda = CInt(rs("Cd_AlmoxarifadoCompraRevenda"))
                    Else
                        .CdAlmoxarifadoCompraRevenda = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoEntradaProducao = CInt(rs("Cd_AlmoxarifadoEntradaProducao"))
                    Else
                        .CdAlmoxarifadoEntradaProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoSaidaInsumoProducao = CInt(rs("Cd_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .CdAlmoxarifadoSaidaInsumoProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaCfOuNfce = CInt(rs("Cd_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .CdAlmoxarifadoVendaCfOuNfce = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaNfe = CInt(rs("Cd_AlmoxarifadoVendaNfe"))
                    Else
                        .CdAlmoxarifadoVendaNfe = 0
                    End If
                    If Not rs("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(rs("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rs("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CInt(rs("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraInsumo = CStr(rs("Nm_AlmoxarifadoCompraInsumo"))
                    Else
                        .NmAlmoxarifadoCompraInsumo = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraRevenda = CStr(rs("Nm_AlmoxarifadoCompraRevenda"))
                    Else
                        .NmAlmoxarifadoCompraRevenda = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoEntradaProducao = CStr(rs("Nm_AlmoxarifadoEntradaProducao"))
                    Else
                        .NmAlmoxarifadoEntradaProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoSaidaInsumoProducao = CStr(rs("Nm_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .NmAlmoxarifadoSaidaInsumoProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaCfOuNfce = CStr(rs("Nm_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .NmAlmoxarifadoVendaCfOuNfce = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaNfe = CStr(rs("Nm_AlmoxarifadoVendaNfe"))
                    Else
                        .NmAlmoxarifadoVendaNfe = String.Empty
                    End If
                    If Not rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(rs("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ParametroAlmoxarifadoBOLista.Add(ParametroAlmoxarifadoBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller.
            If Not rs Is Nothing Then
                rs.Close()
            End If
        End Try

        Return ParametroAlmoxarifadoBOLista

    End Function

    ''' <summary>
    ''' Friend variant of Obter that leaves the connection to the caller. A code of 0 still throws,
    ''' and Nothing is returned when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroAlmoxarifadoBO
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroAlmoxarifado, não foi informado o código para pesquisa")
        End If

        Dim ParametroAlmoxarifadoDAL As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
        Dim rs As DbDataReader = Nothing
        Dim ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO = Nothing

        Try


            ' Permission check against the caller's BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rs = ParametroAlmoxarifadoDAL._obter(BDados, CdPessoaUsuaria)

            If rs.Read() Then
                ParametroAlmoxarifadoBO = New ParametroAlmoxarifadoBO(BDados)
                ' Same NULL-to-0 and NULL-to-String.Empty mapping as the other three readers.
                With ParametroAlmoxarifadoBO

                    'Inicializar campos 
                    If Not rs("Cd_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraInsumo = CInt(rs("Cd_AlmoxarifadoCompraInsumo"))
                    Else
                        .CdAlmoxarifadoCompraInsumo = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .CdAlmoxarifadoCompraRevenda = CInt(rs("Cd_AlmoxarifadoCompraRevenda"))
                    Else
                        .CdAlmoxarifadoCompraRevenda = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoEntradaProducao = CInt(rs("Cd_AlmoxarifadoEntradaProducao"))
                    Else
                        .CdAlmoxarifadoEntradaProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .CdAlmoxarifadoSaidaInsumoProducao = CInt(rs("Cd_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .CdAlmoxarifadoSaidaInsumoProducao = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaCfOuNfce = CInt(rs("Cd_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .CdAlmoxarifadoVendaCfOuNfce = 0
                    End If
                    If Not rs("Cd_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .CdAlmoxarifadoVendaNfe = CInt(rs("Cd_AlmoxarifadoVendaNfe"))
                    Else
                        .CdAlmoxarifadoVendaNfe = 0
                    End If
                    If Not rs("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(rs("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not rs("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CInt(rs("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraInsumo") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraInsumo = CStr(rs("Nm_AlmoxarifadoCompraInsumo"))
                    Else
                        .NmAlmoxarifadoCompraInsumo = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoCompraRevenda") Is DBNull.Value Then
                        .NmAlmoxarifadoCompraRevenda = CStr(rs("Nm_AlmoxarifadoCompraRevenda"))
                    Else
                        .NmAlmoxarifadoCompraRevenda = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoEntradaProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoEntradaProducao = CStr(rs("Nm_AlmoxarifadoEntradaProducao"))
                    Else
                        .NmAlmoxarifadoEntradaProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then
                        .NmAlmoxarifadoSaidaInsumoProducao = CStr(rs("Nm_AlmoxarifadoSaidaInsumoProducao"))
                    Else
                        .NmAlmoxarifadoSaidaInsumoProducao = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaCfOuNfce = CStr(rs("Nm_AlmoxarifadoVendaCfOuNfce"))
                    Else
                        .NmAlmoxarifadoVendaCfOuNfce = String.Empty
                    End If
                    If Not rs("Nm_AlmoxarifadoVendaNfe") Is DBNull.Value Then
                        .NmAlmoxarifadoVendaNfe = CStr(rs("Nm_AlmoxarifadoVendaNfe"))
                    Else
                        .NmAlmoxarifadoVendaNfe = String.Empty
                    End If
                    If Not rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(rs("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes just the reader; BDados remains as the caller left it.
            If Not rs Is Nothing Then
                rs.Close()
            End If
        End Try

        Return ParametroAlmoxarifadoBO
    End Function

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Saves a batch inside one new transaction, but only the items whose FoiAtualizado is True.
    ''' For three BOs where only the second is flagged, _salvar runs once. An empty list, or one
    ''' with no flagged items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroAlmoxarifadoBO As List(Of ParametroAlmoxarifadoBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed after the permission check so that it is reopened inside the TransactionScope
            ' below; a connection opened before a scope exists is generally not enlisted in it.
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already runs in one.
            ' A rollback by the caller does not undo these writes, and these writes do not wait
            ' for the caller's commit.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope; every _salvar in the loop uses this connection.
                BDados.AbrirConexao()

                For Each item In ParametroAlmoxarifadoBO
                    If item.FoiAtualizado Then

                        With item
                            ' Each flagged item is rebound to this BDados before _salvar, so BOs
                            ' built by another instance are saved through this one's connection.
                            .DefinirBDados(BDados)
                            ._salvar()
                        End With

                    End If
                Next

                ' Reached only if every _salvar returned. If one throws, the Using disposes the
                ' scope without Complete and the transaction is aborted, including the items
                ' already saved earlier in the loop.
                scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Also runs after a failure inside the scope, closing the connection that was reopened
            ' there.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-item counterpart of the batch Salvar. It always calls _salvar, with no FoiAtualizado
    ''' check, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed so the connection is reopened inside the new scope, as in the batch Salvar.
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ParametroAlmoxarifadoBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With

                ' Skipped when _salvar throws, so disposing the scope aborts the transaction.
                scope.Complete()
            End Using

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty BO already bound to BDados, guarded by the "Alterar" permission rather than
    ''' "Incluir". Finally closes the connection after the Return value is computed, so the BO is
    ''' handed over with BDados closed. Salvar, Incluir and Alterar reopen it for later writes.
    ''' </summary>
    Public Function Novo() As ParametroAlmoxarifadoBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ParametroAlmoxarifadoBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function


    ''' <summary>
    ''' Inserts one BO and returns the Integer from its _incluir. Unlike Salvar and Excluir it opens
    ''' no TransactionScope, and the insert runs on the connection opened for the permission check.
    ''' </summary>
    Public Function Incluir(ByRef ParametroAlmoxarifado As ParametroAlmoxarifadoBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            With ParametroAlmoxarifado
                .DefinirBDados(BDados)
                ' The Return inside Try still lets Finally close the connection once _incluir has
                ' finished.
                Return ParametroAlmoxarifado._incluir()
            End With

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Updates one BO on the connection opened for the permission check, without a
    ''' TransactionScope, under the "Alterar" permission.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroAlmoxarifado As ParametroAlmoxarifadoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            With ParametroAlmoxarifado
                .DefinirBDados(BDados)
                ParametroAlmoxarifado._alterar()
            End With

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. A failure on any item skips Complete, so the whole transaction is aborted. As
    ''' in Salvar, the connection is closed after the permission check and reopened inside the
    ''' scope.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroAlmoxarifadoBO As List(Of ParametroAlmoxarifadoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Each item is rebound to this BDados before _excluir, so BOs built elsewhere are
                ' deleted through this instance's connection.
                For Each item In ParametroAlmoxarifadoBO
                    With item
                        .DefinirBDados(BDados)
                        item._excluir()
                    End With
                Next

                ' Reached only when every _excluir has returned.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete in its own RequiresNew transaction, under the "Excluir" permission, with
    ''' the same close-and-reopen around the scope.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                With ParametroAlmoxarifadoBO
                    .DefinirBDados(BDados)
                    ParametroAlmoxarifadoBO._excluir()
                End With

                ' Skipped on failure, so disposing the scope aborts the delete.
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Métodos Privados "
    ''' <summary>
    ''' Grants or refuses by the operation name passed in. It first loads the user through
    ''' Contexto._obterUsuario with usuarioVO and BDados, so a failure there propagates before any
    ''' name is checked. All five listed names return True, and any other name throws
    ''' ErroGenericoException. For example, "Imprimir" returns True, while "Listar" throws rather
    ''' than returning False. The callers in this class pass only "Consultar", "Incluir", "Alterar"
    ''' and "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _VTPermissao As Boolean = False
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                _VTPermissao = True
            Case "Incluir"
                _VTPermissao = True
            Case "Alterar"
                _VTPermissao = True
            Case "Excluir"
                _VTPermissao = True
            Case "Imprimir"
                _VTPermissao = True
            Case Else
                ' The name is joined to the support text before formatting, so "Listar" gives a
                ' message ending in "Listar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        ' Reached only for a recognised name, so the value here is True.
        Return _VTPermissao

    End Function
#End Region

End Class
