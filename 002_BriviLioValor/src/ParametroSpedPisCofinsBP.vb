' Reads, creates, updates and deletes ParametroSpedPisCofinsBO records keyed by CdPessoaUsuaria,
' along with the ParametroSpedPisCofinsCfopBO rows tied to a user code and a CFOP code, all over
' the one BancoDeDados chosen at construction. Most public methods open the connection, call
' _acessoPermitido, do their work and close the connection in Finally. The Friend underscore
' methods do the same work without opening or closing, so code that already holds the connection
' open can reuse them. Salvar and Excluir close the connection after the permission check and
' reopen it inside a RequiresNew TransactionScope, so a batch commits or rolls back as one unit.
' Each reader row is copied column by column into a new business object, and a DBNull becomes 0,
' False or an empty string.
Imports System.Data.Common
Imports System.Transactions

''' <summary>
''' Each instance keeps one BancoDeDados and one UsuarioVO for its whole life. Every BO it builds or
''' saves is bound to that same BancoDeDados.
''' </summary>
Public Class ParametroSpedPisCofinsBP

    ''' <summary>
    ''' Database gateway for every call on this instance. Public methods open and close it around
    ''' each operation; the Friend methods expect the caller to have opened it already.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User context handed to Contexto._obterUsuario each time _acessoPermitido runs.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

#Region "Construtura"
    ''' <summary>
    ''' Calling this constructor always throws, so an instance cannot be built without choosing a
    ''' module and, through it, a BancoDeDados.
    ''' </summary>
    Sub New()
        ' Callers must use the public constructor that takes a module, or the Friend one that
        ' takes an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroSpedPisCofinsBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Contrutura publica
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados built for that same module, with an empty
        ' second argument. A ModuloSistema value outside these ten cases matches no branch and
        ' leaves _BDados as Nothing, so the first later call that goes through BDados raises a
        ' NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Simplificado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Simplificado, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.Nfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Nfe, "")
            Case Comum.Enumerador.ModuloSistema.Pdv
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pdv, "")
            Case Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe, "")
            Case Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.SpedFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SpedFiscal, "")
            Case Comum.Enumerador.ModuloSistema.SpedPisCofins
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SpedPisCofins, "")
        End Select

        ' The user is stored after the module switch and is read only by _acessoPermitido.
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Friend constructor for code in this assembly that already owns a BancoDeDados. This BP then
    ''' works on that caller's connection instead of creating its own, which is what the Friend
    ''' underscore methods below are built for.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' The gateway is stored as given, with no module check, so whatever state the caller left
        ' it in (open or closed) carries over.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Exposes the gateway so other code can bind business objects to the same connection, as this
    ''' class does through DefinirBDados and the BO constructors.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' Read by _acessoPermitido when it looks up the user.
    ''' </summary>
    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

#Region "Andamento do Processo"
    ''' <summary>
    ''' Eventos publicos que iramos usar para dizer o andamento do sesso
    ''' </summary>
    Public Event AndamentoParametroSpedPisCofins(ByVal DsAndamento As String)
#End Region

#Region "Metodos Publicos"
    ''' <summary>
    ''' Traz as ParametroSpedPisCofinss Conforme os parametros Abaixo
    ''' 
    ''' </summary>
    ''' <returns>Coleção de objetos ParametroSpedPisCofins</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of ParametroSpedPisCofinsBO)

        ' A DAL instance is requested from the factory on every call. Nothing is cached on this
        ' object between calls.
        Dim DAL As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        ' Starts as Nothing so the Finally block can tell whether the DAL ever returned a reader.
        Dim dr As DbDataReader = Nothing
        ' Created before Try, so a call that finds no rows still returns this empty list and not
        ' Nothing.
        Dim ParametroSpedPisCofinsBOs As New List(Of ParametroSpedPisCofinsBO)
        Try
            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario. It then stays open through the whole read loop until
            ' Finally.
            BDados.AbrirConexao()

            ' The permission failure is thrown inside Try, so Finally still closes the connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If


            ' CdPessoaUsuaria defaults to Nothing, which is 0 for an Integer, so a call without an
            ' argument passes 0 to the DAL. Which rows that returns is decided inside the DAL.
            dr = DAL._consultar(BDados, CdPessoaUsuaria)

            ' Each row becomes one new BO bound to BDados. With no matching rows the loop body
            ' never runs and the empty list is returned.
            While dr.Read
                Dim parametroSpedPisCofinsBO As New ParametroSpedPisCofinsBO(BDados)
                With parametroSpedPisCofinsBO
                    ' Every column follows the same rule: a DBNull becomes the type's default (0
                    ' for the user code and checksum, String.Empty for account identifications,
                    ' False for the sync flag); otherwise the raw value is assigned and converted
                    ' implicitly to the property type.
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        ' Assigning Nothing to an Integer property stores 0, the same value that
                        ' Obter rejects as a missing code.
                        .CdPessoaUsuaria = Nothing
                    End If

                    ' The account identification columns are copied one per suffix. Adding a
                    ' column means adding a block here and in the three other readers of this
                    ' class, Obter, _consultar and _obter, which map the same columns in the same
                    ' order.
                    If Not dr.Item("Ds_IdentificacaoContaContabilA170") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilA170 = dr.Item("Ds_IdentificacaoContaContabilA170")
                    Else
                        ' A NULL identification becomes String.Empty, never Nothing, so string
                        ' operations on the property do not meet a null reference.
                        .DsIdentificacaoContaContabilA170 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC381") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC381 = dr.Item("Ds_IdentificacaoContaContabilC381")
                    Else
                        .DsIdentificacaoContaContabilC381 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC385") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC385 = dr.Item("Ds_IdentificacaoContaContabilC385")
                    Else
                        .DsIdentificacaoContaContabilC385 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC481") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC481 = dr.Item("Ds_IdentificacaoContaContabilC481")
                    Else
                        .DsIdentificacaoContaContabilC481 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC485") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC485 = dr.Item("Ds_IdentificacaoContaContabilC485")
                    Else
                        .DsIdentificacaoContaContabilC485 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC501 = dr.Item("Ds_IdentificacaoContaContabilC501")
                    Else
                        .DsIdentificacaoContaContabilC501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC505 = dr.Item("Ds_IdentificacaoContaContabilC505")
                    Else
                        .DsIdentificacaoContaContabilC505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD501 = dr.Item("Ds_IdentificacaoContaContabilD501")
                    Else
                        .DsIdentificacaoContaContabilD501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD505 = dr.Item("Ds_IdentificacaoContaContabilD505")
                    Else
                        .DsIdentificacaoContaContabilD505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilF550") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilF550 = dr.Item("Ds_IdentificacaoContaContabilF550")
                    Else
                        .DsIdentificacaoContaContabilF550 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM400") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM400 = dr.Item("Ds_IdentificacaoContaContabilM400")
                    Else
                        .DsIdentificacaoContaContabilM400 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM410") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM410 = dr.Item("Ds_IdentificacaoContaContabilM410")
                    Else
                        .DsIdentificacaoContaContabilM410 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM800") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM800 = dr.Item("Ds_IdentificacaoContaContabilM800")
                    Else
                        .DsIdentificacaoContaContabilM800 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM810") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM810 = dr.Item("Ds_IdentificacaoContaContabilM810")
                    Else
                        .DsIdentificacaoContaContabilM810 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD101") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD101 = dr.Item("Ds_IdentificacaoContaContabilD101")
                    Else
                        .DsIdentificacaoContaContabilD101 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD105") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD105 = dr.Item("Ds_IdentificacaoContaContabilD105")
                    Else
                        .DsIdentificacaoContaContabilD105 = String.Empty
                    End If

                    ' D100 is read after D101 and D105; the order of these blocks has no effect,
                    ' because each one reads its column by name.
                    If Not dr.Item("Ds_IdentificacaoContaContabilD100") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD100 = dr.Item("Ds_IdentificacaoContaContabilD100")
                    Else
                        .DsIdentificacaoContaContabilD100 = String.Empty
                    End If

                    ' A NULL sync flag reads as False.
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    ' Example: a row whose No_CheckSum is NULL yields a BO with NoCheckSum equal
                    ' to 0.
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' A row is added only after all of its columns are mapped. If mapping throws, the
                ' exception propagates and the caller receives no list at all, not a partial one.
                ParametroSpedPisCofinsBOs.Add(parametroSpedPisCofinsBO)
            End While
        Catch ex As Exception
            ' Rethrows to the caller once Finally has closed the connection and the reader.
            Throw ex
        Finally
            ' Runs on success and on failure, including a failed permission check, so a public
            ' Consultar never leaves the connection open.
            BDados.FecharConexao()
            ' dr is still Nothing when the permission check or the DAL call threw, so the reader
            ' is closed only if one was obtained.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return ParametroSpedPisCofinsBOs
    End Function

    ''' <summary>
    ''' Fetches one record by user code. It returns Nothing when the reader has no row, so callers
    ''' must check for Nothing before using the result.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroSpedPisCofinsBO
        ' For an Integer, comparing with Nothing means comparing with 0. Obter(0) throws this
        ' exception before any connection is opened, while Obter(7) goes on to the query.
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofins, não foi informado o código para pesquisa")
        End If

        Dim DAL As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        ' Declared without an initializer; a local reference variable starts as Nothing, and the
        ' Finally check depends on that when an earlier step throws.
        Dim dr As DbDataReader

        ' Stays Nothing unless a row is read, which gives the not-found result.
        Dim parametroSpedPisCofinsBO As ParametroSpedPisCofinsBO = Nothing
        Try

            ' Opened before the permission check for the same reason as in Consultar: the user
            ' lookup uses BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows the DAL returns are ignored and then
            ' discarded when Finally closes the reader.
            If dr.Read Then
                parametroSpedPisCofinsBO = New ParametroSpedPisCofinsBO(BDados)
                With parametroSpedPisCofinsBO
                    ' Same column-to-property mapping and DBNull defaults as Consultar, applied to
                    ' a single row.
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilA170") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilA170 = dr.Item("Ds_IdentificacaoContaContabilA170")
                    Else
                        .DsIdentificacaoContaContabilA170 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC381") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC381 = dr.Item("Ds_IdentificacaoContaContabilC381")
                    Else
                        .DsIdentificacaoContaContabilC381 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC385") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC385 = dr.Item("Ds_IdentificacaoContaContabilC385")
                    Else
                        .DsIdentificacaoContaContabilC385 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC481") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC481 = dr.Item("Ds_IdentificacaoContaContabilC481")
                    Else
                        .DsIdentificacaoContaContabilC481 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC485") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC485 = dr.Item("Ds_IdentificacaoContaContabilC485")
                    Else
                        .DsIdentificacaoContaContabilC485 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC501 = dr.Item("Ds_IdentificacaoContaContabilC501")
                    Else
                        .DsIdentificacaoContaContabilC501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC505 = dr.Item("Ds_IdentificacaoContaContabilC505")
                    Else
                        .DsIdentificacaoContaContabilC505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD501 = dr.Item("Ds_IdentificacaoContaContabilD501")
                    Else
                        .DsIdentificacaoContaContabilD501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD505 = dr.Item("Ds_IdentificacaoContaContabilD505")
                    Else
                        .DsIdentificacaoContaContabilD505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilF550") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilF550 = dr.Item("Ds_IdentificacaoContaContabilF550")
                    Else
                        .DsIdentificacaoContaContabilF550 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM400") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM400 = dr.Item("Ds_IdentificacaoContaContabilM400")
                    Else
                        .DsIdentificacaoContaContabilM400 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM410") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM410 = dr.Item("Ds_IdentificacaoContaContabilM410")
                    Else
                        .DsIdentificacaoContaContabilM410 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM800") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM800 = dr.Item("Ds_IdentificacaoContaContabilM800")
                    Else
                        .DsIdentificacaoContaContabilM800 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM810") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM810 = dr.Item("Ds_IdentificacaoContaContabilM810")
                    Else
                        .DsIdentificacaoContaContabilM810 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD101") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD101 = dr.Item("Ds_IdentificacaoContaContabilD101")
                    Else
                        .DsIdentificacaoContaContabilD101 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD105") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD105 = dr.Item("Ds_IdentificacaoContaContabilD105")
                    Else
                        .DsIdentificacaoContaContabilD105 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD100") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD100 = dr.Item("Ds_IdentificacaoContaContabilD100")
                    Else
                        .DsIdentificacaoContaContabilD100 = String.Empty
                    End If

                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including the zero-code guard? No: that guard
            ' throws before Try, so this Finally runs only once the Try has been entered.
            BDados.FecharConexao()
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Nothing when no row matched; otherwise the populated BO.
        Return parametroSpedPisCofinsBO

    End Function

    ''' <summary>
    ''' Gives the same result as Consultar but never opens or closes the connection. It is for
    ''' callers in this assembly that already have BDados open, and the permission check still runs
    ''' its user lookup through that open connection.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of ParametroSpedPisCofinsBO)

        ' A fresh DAL from the factory, as in the public version.
        Dim DAL As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        Dim dr As DbDataReader = Nothing
        Dim ParametroSpedPisCofinsBOs As New List(Of ParametroSpedPisCofinsBO)
        Try
            ' No AbrirConexao here: the caller must have opened BDados before calling, or the user
            ' lookup and the query run on a closed gateway.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Same DAL call and same argument handling as Consultar, so a missing CdPessoaUsuaria
            ' also reaches the DAL as 0.
            dr = DAL._consultar(BDados, CdPessoaUsuaria)

            ' Rows are mapped exactly as in Consultar; keep both copies in step when a column is
            ' added or renamed.
            While dr.Read
                Dim parametroSpedPisCofinsBO As New ParametroSpedPisCofinsBO(BDados)
                With parametroSpedPisCofinsBO
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        ' A NULL user code is stored as 0.
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilA170") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilA170 = dr.Item("Ds_IdentificacaoContaContabilA170")
                    Else
                        .DsIdentificacaoContaContabilA170 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC381") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC381 = dr.Item("Ds_IdentificacaoContaContabilC381")
                    Else
                        .DsIdentificacaoContaContabilC381 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC385") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC385 = dr.Item("Ds_IdentificacaoContaContabilC385")
                    Else
                        .DsIdentificacaoContaContabilC385 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC481") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC481 = dr.Item("Ds_IdentificacaoContaContabilC481")
                    Else
                        .DsIdentificacaoContaContabilC481 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC485") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC485 = dr.Item("Ds_IdentificacaoContaContabilC485")
                    Else
                        .DsIdentificacaoContaContabilC485 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC501 = dr.Item("Ds_IdentificacaoContaContabilC501")
                    Else
                        .DsIdentificacaoContaContabilC501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC505 = dr.Item("Ds_IdentificacaoContaContabilC505")
                    Else
                        .DsIdentificacaoContaContabilC505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD501 = dr.Item("Ds_IdentificacaoContaContabilD501")
                    Else
                        .DsIdentificacaoContaContabilD501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD505 = dr.Item("Ds_IdentificacaoContaContabilD505")
                    Else
                        .DsIdentificacaoContaContabilD505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilF550") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilF550 = dr.Item("Ds_IdentificacaoContaContabilF550")
                    Else
                        .DsIdentificacaoContaContabilF550 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM400") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM400 = dr.Item("Ds_IdentificacaoContaContabilM400")
                    Else
                        .DsIdentificacaoContaContabilM400 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM410") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM410 = dr.Item("Ds_IdentificacaoContaContabilM410")
                    Else
                        .DsIdentificacaoContaContabilM410 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM800") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM800 = dr.Item("Ds_IdentificacaoContaContabilM800")
                    Else
                        .DsIdentificacaoContaContabilM800 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM810") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM810 = dr.Item("Ds_IdentificacaoContaContabilM810")
                    Else
                        .DsIdentificacaoContaContabilM810 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD101") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD101 = dr.Item("Ds_IdentificacaoContaContabilD101")
                    Else
                        .DsIdentificacaoContaContabilD101 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD105") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD105 = dr.Item("Ds_IdentificacaoContaContabilD105")
                    Else
                        .DsIdentificacaoContaContabilD105 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD100") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD100 = dr.Item("Ds_IdentificacaoContaContabilD100")
                    Else
                        .DsIdentificacaoContaContabilD100 = String.Empty
                    End If

                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Each object is added only after its full mapping, as in Consultar.
                ParametroSpedPisCofinsBOs.Add(parametroSpedPisCofinsBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays under the caller's control and
            ' remains open after return.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return ParametroSpedPisCofinsBOs
    End Function

    ''' <summary>
    ''' Counterpart of Obter that does not touch the connection. It has the same zero-code guard and
    ''' the same single-row mapping, and it returns Nothing when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroSpedPisCofinsBO
        ' Obter and _obter reject the same input: _obter(0) throws before the DAL is created.
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofins, não foi informado o código para pesquisa")
        End If

        Dim DAL As IParametroSpedPisCofinsDAL = FabricaDeDados.FabricarParametroSpedPisCofinsDAL
        Dim dr As DbDataReader

        Dim parametroSpedPisCofinsBO As ParametroSpedPisCofinsBO = Nothing
        Try
            ' The permission lookup runs on the caller's already open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdPessoaUsuaria)

            ' As in Obter, only the first row counts.
            If dr.Read Then
                parametroSpedPisCofinsBO = New ParametroSpedPisCofinsBO(BDados)
                With parametroSpedPisCofinsBO
                    ' Same mapping as the other three readers; a NULL user code becomes 0.
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilA170") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilA170 = dr.Item("Ds_IdentificacaoContaContabilA170")
                    Else
                        .DsIdentificacaoContaContabilA170 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC381") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC381 = dr.Item("Ds_IdentificacaoContaContabilC381")
                    Else
                        .DsIdentificacaoContaContabilC381 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC385") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC385 = dr.Item("Ds_IdentificacaoContaContabilC385")
                    Else
                        .DsIdentificacaoContaContabilC385 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC481") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC481 = dr.Item("Ds_IdentificacaoContaContabilC481")
                    Else
                        .DsIdentificacaoContaContabilC481 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC485") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC485 = dr.Item("Ds_IdentificacaoContaContabilC485")
                    Else
                        .DsIdentificacaoContaContabilC485 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC501 = dr.Item("Ds_IdentificacaoContaContabilC501")
                    Else
                        .DsIdentificacaoContaContabilC501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilC505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilC505 = dr.Item("Ds_IdentificacaoContaContabilC505")
                    Else
                        .DsIdentificacaoContaContabilC505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD501") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD501 = dr.Item("Ds_IdentificacaoContaContabilD501")
                    Else
                        .DsIdentificacaoContaContabilD501 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD505") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD505 = dr.Item("Ds_IdentificacaoContaContabilD505")
                    Else
                        .DsIdentificacaoContaContabilD505 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilF550") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilF550 = dr.Item("Ds_IdentificacaoContaContabilF550")
                    Else
                        .DsIdentificacaoContaContabilF550 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM400") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM400 = dr.Item("Ds_IdentificacaoContaContabilM400")
                    Else
                        .DsIdentificacaoContaContabilM400 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM410") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM410 = dr.Item("Ds_IdentificacaoContaContabilM410")
                    Else
                        .DsIdentificacaoContaContabilM410 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM800") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM800 = dr.Item("Ds_IdentificacaoContaContabilM800")
                    Else
                        .DsIdentificacaoContaContabilM800 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilM810") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilM810 = dr.Item("Ds_IdentificacaoContaContabilM810")
                    Else
                        .DsIdentificacaoContaContabilM810 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD101") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD101 = dr.Item("Ds_IdentificacaoContaContabilD101")
                    Else
                        .DsIdentificacaoContaContabilD101 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD105") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD105 = dr.Item("Ds_IdentificacaoContaContabilD105")
                    Else
                        .DsIdentificacaoContaContabilD105 = String.Empty
                    End If

                    If Not dr.Item("Ds_IdentificacaoContaContabilD100") Is DBNull.Value Then
                        .DsIdentificacaoContaContabilD100 = dr.Item("Ds_IdentificacaoContaContabilD100")
                    Else
                        .DsIdentificacaoContaContabilD100 = String.Empty
                    End If

                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' dr is Nothing if the permission check threw, so the Close call is skipped.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        ' Nothing when the reader had no row.
        Return parametroSpedPisCofinsBO

    End Function

    ''' <summary>
    ''' Salva os objetos da coleção informado no BD
    ''' </summary>
    ''' <param name="ParametroSpedPisCofinsBO">Coleção de objetos para ser persistida no banco</param>
    Public Sub Salvar(ByRef ParametroSpedPisCofinsBO As List(Of ParametroSpedPisCofinsBO))
        ' The connection is opened only long enough to check the permission. It is then closed so
        ' that the next open happens inside the transaction scope.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closing here lets the reopen below take place while the new scope is the ambient
            ' transaction, so the saves run on a connection opened inside that transaction.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller already has one.
            ' These saves therefore commit or roll back on their own, apart from any outer scope.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Items whose FoiAtualizado is False are skipped. For example, in a list of three
                ' where only the second changed, _salvar is called once.
                For Each item As ParametroSpedPisCofinsBO In ParametroSpedPisCofinsBO
                    If item.FoiAtualizado Then
                        ' Each item is rebound to this BP's BancoDeDados before saving, so items
                        ' loaded through another BP still write through the connection opened in
                        ' this scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If

                Next
                ' Reached only if every _salvar succeeded. If any save throws, the scope is
                ' disposed without Complete and the whole batch rolls back.
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope has been disposed, on success and on failure.
            ' On the permission-failure path it closes the connection opened at the top.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva o Objeto informado no BD
    ''' </summary>
    ''' <param name="ParametroSpedPisCofinsBO">Objeto ParametroSpedPisCofinsBO para ser salvo</param>
    Public Sub Salvar(ByRef ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO)
        ' Same check, close and reopen-in-scope sequence as the list overload, for one object.
        ' Here the object is saved without looking at FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The object is bound to this BP's gateway before _salvar so it writes through the
                ' connection opened inside the scope.
                ParametroSpedPisCofinsBO.DefinirBDados(BDados)
                ParametroSpedPisCofinsBO._salvar()
                ' Without Complete, the save is rolled back when the Using block ends, for example
                ' if _salvar throws.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Cria um novo ParametroSpedPisCofinsBO
    ''' </summary>
    ''' <returns></returns>
    Public Function Novo() As ParametroSpedPisCofinsBO
        ' Builds a new BO bound to BDados after an Alterar permission check. The object is not
        ' passed to any save call here; persisting it requires Incluir or Salvar.
        Dim parametroSpedPisCofinsBO As ParametroSpedPisCofinsBO
        Try
            ' The connection is opened only so the permission lookup can run, and it is closed in
            ' Finally right after construction.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            parametroSpedPisCofinsBO = New ParametroSpedPisCofinsBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Reached only when no exception occurred; on failure the exception propagates before this
        ' line.
        Return parametroSpedPisCofinsBO
    End Function
    ''' <summary>
    ''' Inclui um objeto ParametroSpedPisCofinsBO na Base
    ''' </summary>
    ''' <param name="ParametroSpedPisCofins">Objeto ParametroSpedPisCofins</param>
    ''' <returns>Codigo da novo ParametroSpedPisCofinsBO</returns>
    Public Function Incluir(ByRef ParametroSpedPisCofins As ParametroSpedPisCofinsBO) As Integer
        ' Inserts through the BO's _incluir and returns its Integer result. This runs on the plain
        ' open connection, with no TransactionScope, unlike Salvar and Excluir.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' Binds the object to this BP's gateway so _incluir uses the connection just opened.
            ParametroSpedPisCofins.DefinirBDados(BDados)
            ' A Return inside Try still runs Finally, so _incluir executes while the connection is
            ' open and the connection closes after the value is computed.
            Return ParametroSpedPisCofins._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Altera um objeto ParametroSpedPisCofinsBO na Base
    ''' </summary>
    ''' <param name="ParametroSpedPisCofins">Objeto ParametroSpedPisCofins</param>
    Public Sub Alterar(ByRef ParametroSpedPisCofins As ParametroSpedPisCofinsBO)
        ' Updates one BO through _alterar on the open connection, after an Alterar permission
        ' check. No TransactionScope is used.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Rebinding is needed because the object may have been built with another
            ' BancoDeDados.
            ParametroSpedPisCofins.DefinirBDados(BDados)
            ParametroSpedPisCofins._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma coleção de objetos ParametroSpedPisCofins na Base
    ''' </summary>
    ''' <remarks>Esse processo será executado com transição</remarks>
    ''' <param name="ParametroSpedPisCofinsBO">Coleção de objetos ParametroSpedPisCofins</param>
    Public Sub Excluir(ByRef ParametroSpedPisCofinsBO As List(Of ParametroSpedPisCofinsBO),
                       Optional ByVal IcSincronizando As Boolean = Nothing)
        ' Deletes every item in the list, whatever its FoiAtualizado value, inside one RequiresNew
        ' transaction. A failure on any item rolls back all of the deletions.
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so the reopen happens inside the scope, as in Salvar.
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each item As ParametroSpedPisCofinsBO In ParametroSpedPisCofinsBO
                    ' Each item is bound to the connection opened inside the scope before
                    ' _excluir.
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next

                ' Skipped when any _excluir throws, which leaves every deletion in the batch
                ' uncommitted.
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes one object using the same sequence as the list overload: permission check, close,
    ''' then reopen inside a RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroSpedPisCofinsBO As ParametroSpedPisCofinsBO,
                       Optional ByVal IcSincronizando As Boolean = Nothing)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroSpedPisCofinsBO.DefinirBDados(BDados)
                ParametroSpedPisCofinsBO._excluir()
                ' Commits only the single deletion; an exception from _excluir leaves it rolled
                ' back.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Metodos Privados"


    ''' <summary>
    ''' First fetches the user through Contexto._obterUsuario on BDados, then decides by operation
    ''' name. Consultar, Incluir, Alterar, Excluir and Imprimir give True, and any other name throws
    ''' ErroGenericoException. Callers in this class have BDados open, or expect it to be open,
    ''' before calling.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim Resultado As Boolean = False
        ' Runs before the name switch, so an exception from the user lookup reaches the caller
        ' even for a known operation name.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo

            Case "Consultar"
                Resultado = True
            Case "Incluir"
                Resultado = True
            Case "Alterar"
                Resultado = True
            Case "Excluir"
                Resultado = True
            Case "Imprimir"
                Resultado = True
            ' For example, _acessoPermitido("Gravar") throws here instead of returning False. The
            ' name is built into the message together with the support text.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Starts as False and is set to True by each named case; it is never returned as False,
        ' because the Else branch throws.
        Return Resultado
    End Function

#End Region

#Region "ParametroSpedPisCofinsCfop"
    ''' <summary>
    ''' Salva a coleção de ParametroSpedPisCofinsCfop para o banco de dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Public Sub SalvarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer)
        ' Each public method in this region only opens the connection, delegates to the matching
        ' Friend method and closes the connection in Finally.
        Try
            BDados.AbrirConexao()
            ' Saves every existing Cfop parameter row for this user and CFOP again; see the Friend
            ' overload for the details.
            _salvarParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva a Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    ''' <returns>ParametroSpedPisCofinsCfop Salva</returns>
    Public Function SalvarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String) As ParametroSpedPisCofinsCfopBO
        ' Builds and saves one Cfop parameter row from the three values and returns the BO that
        ' was saved. Finally closes the connection after the return value is ready.
        Try
            BDados.AbrirConexao()
            Return _salvarParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop, DsIdentificacaoContaContabil)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Exclui uma Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Public Sub ExcluirParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String)
        ' Deletes the single row identified by user, CFOP and account identification.
        Try
            BDados.AbrirConexao()
            _excluirParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop, DsIdentificacaoContaContabil)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every row for the user and CFOP, with no account identification filter.
    ''' </summary>
    Public Sub ExcluirParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer)
        Try
            BDados.AbrirConexao()
            _excluirParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Obter uma Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    ''' <returns>ParametroSpedPisCofinsCfop</returns>
    Public Function ObterParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String) As ParametroSpedPisCofinsCfopBO
        ' Returns a BO even when no row matches; see the Friend method for that case.
        Try
            BDados.AbrirConexao()
            Return _obterParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop, DsIdentificacaoContaContabil)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Consulta Coleção de ParametroSpedPisCofinsCfop no banco de dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Public Function ConsultarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer) As List(Of ParametroSpedPisCofinsCfopBO)
        ' Returns an empty list when nothing matches. A user code of 0 throws inside the Friend
        ' method, and Finally still closes the connection.
        Try
            BDados.AbrirConexao()
            Return _consultarParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


#End Region

#Region "Internal"
#Region "ParametroSpedPisCofinsCfop"

    ''' <summary>
    ''' Salva a coleção de ParametroSpedPisCofinsCfop para o banco de dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Friend Sub _salvarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer)

        ' Loads the existing rows for the user and CFOP, then saves each one again. A user code of
        ' 0 throws in the consult before anything is saved, and when there are no rows nothing is
        ' saved.
        Dim collParametro As List(Of ParametroSpedPisCofinsCfopBO) = _consultarParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop)
        For Each ParametroSpedPisCofinsCfop In collParametro
            With ParametroSpedPisCofinsCfop
                ' The objects were built with BDados by the consult; DefinirBDados sets it again
                ' before each _salvar.
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Salva a Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    ''' <returns>ParametroSpedPisCofinsCfop Salva</returns>
    Friend Function _salvarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String) As ParametroSpedPisCofinsCfopBO
        ' Creates a fresh BO and sets only the three key fields before saving. Any other field,
        ' such as NmContaContabil, stays as the constructor left it.
        Dim ParametroSpedPisCofinsCfopBO As New ParametroSpedPisCofinsCfopBO(BDados)
        With ParametroSpedPisCofinsCfopBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCfop = CdCfop
            .DsIdentificacaoContaContabil = DsIdentificacaoContaContabil
            ' _salvar runs on whatever connection state the caller set up; this method neither
            ' opens nor closes BDados.
            ._salvar()
        End With
        ' The same object that was saved, with the three values passed in.
        Return ParametroSpedPisCofinsCfopBO
    End Function

    ''' <summary>
    ''' Exclui uma Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Friend Sub _excluirParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String)

        ' Builds a BO from the three values, then calls _consultar on it before _excluir, so the
        ' delete runs on an object that has gone through its own consult.
        Dim ParametroSpedPisCofinsCfopBO As New ParametroSpedPisCofinsCfopBO(BDados)
        With ParametroSpedPisCofinsCfopBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdCfop = CdCfop
            .DsIdentificacaoContaContabil = DsIdentificacaoContaContabil
            ._consultar()
            ' Runs only after _consultar returns without throwing.
            ._excluir()
        End With

    End Sub

    Friend Sub _excluirParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer)
        ' Deletes every row for the user and CFOP. Each row is loaded into the list, then passed
        ' through _consultar and _excluir. A user code of 0 throws before any deletion, and when
        ' there are no rows nothing happens.
        Dim collParametro As List(Of ParametroSpedPisCofinsCfopBO) = _consultarParametroSpedPisCofinsCfop(CdPessoaUsuaria, CdCfop)
        For Each ParametroSpedPisCofinsCfop In collParametro
            With ParametroSpedPisCofinsCfop
                ' Rebinding keeps every delete on this BP's connection.
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Obter uma Parametro para o dominio
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    ''' <returns>ParametroSpedPisCofinsCfop</returns>
    Friend Function _obterParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer, DsIdentificacaoContaContabil As String) As ParametroSpedPisCofinsCfopBO
        ' A fresh DAL from the factory for each call.
        Dim DAL As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
        Dim dr As DbDataReader

        ' The BO is created before the guard and before the read. When no row matches, the method
        ' still returns this object with no columns copied in, which differs from Obter returning
        ' Nothing.
        Dim ParametroSpedPisCofinsCfopBO As New ParametroSpedPisCofinsCfopBO(BDados)
        ' All three keys must be given. A CdPessoaUsuaria or CdCfop of 0, or an empty account
        ' identification, throws before the DAL is called; for example (5, 0, any identification)
        ' fails on the CFOP.
        If CdPessoaUsuaria = Nothing OrElse CdCfop = Nothing OrElse DsIdentificacaoContaContabil = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofinsCfop, não foi informado o código para pesquisa")
        End If

        Try
            ' The DAL takes CFOP before the user code, which is a different order from this
            ' method's own parameters; keep that order when editing the call.
            dr = DAL._consultar(BDados, CdCfop, CdPessoaUsuaria, DsIdentificacaoContaContabil)

            ' Only the first row is mapped.
            If dr.Read Then
                With ParametroSpedPisCofinsCfopBO
                    ' Besides the keys, this reader copies Nm_ContaContabil, the sync flag and the
                    ' checksum, using the same DBNull defaults as the other readers.
                    If Not dr.Item("Cd_Cfop") Is DBNull.Value Then
                        .CdCfop = dr.Item("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ds_IdentificacaoContaContabil") Is DBNull.Value Then
                        .DsIdentificacaoContaContabil = dr.Item("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If
                    ' The account name is read only from the query result and is never set by the
                    ' save paths in this class.
                    If Not dr.Item("Nm_ContaContabil") Is DBNull.Value Then
                        .NmContaContabil = dr.Item("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' dr is still Nothing if the DAL call threw, so the Close call is skipped.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try


        ' Either the populated BO or the bare object created before the guard.
        Return ParametroSpedPisCofinsCfopBO
    End Function

    ''' <summary>
    ''' Consulta Coleção de ParametroSpedPisCofinsCfop no banco de dados.
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Pessoas Usuaria</param>
    ''' <param name="CdCfop">Cfop</param>
    Friend Function _consultarParametroSpedPisCofinsCfop(CdPessoaUsuaria As Integer, CdCfop As Integer) As List(Of ParametroSpedPisCofinsCfopBO)
        ' Only the user code is validated. CdCfop is passed to the DAL as given, including 0.
        Dim DAL As IParametroSpedPisCofinsCfopDAL = FabricaDeDados.FabricarParametroSpedPisCofinsCfopDAL
        Dim dr As DbDataReader
        Dim colParametroSpedPisCofinsCfop As New List(Of ParametroSpedPisCofinsCfopBO)
        ' Example: _consultarParametroSpedPisCofinsCfop(0, 5102) throws here, before any reader is
        ' opened.
        If CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ParametroSpedPisCofinsCfop, não foi informado o código para pesquisa")
        End If

        Try
            ' Same DAL call as _obter but with an empty identification argument, and every
            ' returned row is kept instead of only the first.
            dr = DAL._consultar(BDados, CdCfop, CdPessoaUsuaria, "")
            While dr.Read
                ' Each row gets its own BO bound to BDados, so the callers that save and delete
                ' can use it directly.
                Dim ParametroSpedPisCofinsCfopBO As New ParametroSpedPisCofinsCfopBO(BDados)
                With ParametroSpedPisCofinsCfopBO
                    If Not dr.Item("Cd_Cfop") Is DBNull.Value Then
                        .CdCfop = dr.Item("Cd_Cfop")
                    Else
                        .CdCfop = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ds_IdentificacaoContaContabil") Is DBNull.Value Then
                        .DsIdentificacaoContaContabil = dr.Item("Ds_IdentificacaoContaContabil")
                    Else
                        .DsIdentificacaoContaContabil = String.Empty
                    End If
                    If Not dr.Item("Nm_ContaContabil") Is DBNull.Value Then
                        .NmContaContabil = dr.Item("Nm_ContaContabil")
                    Else
                        .NmContaContabil = String.Empty
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' A row is added only after all six columns are mapped.
                colParametroSpedPisCofinsCfop.Add(ParametroSpedPisCofinsCfopBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays with the caller, which lets
            ' _salvarParametroSpedPisCofinsCfop and _excluirParametroSpedPisCofinsCfop keep
            ' working on it afterwards.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try


        ' An empty list when no rows match; never Nothing.
        Return colParametroSpedPisCofinsCfop
    End Function


#End Region

#End Region

End Class
