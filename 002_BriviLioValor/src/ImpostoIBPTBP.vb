' Business layer for IBPT tax-rate records, which are keyed by NCM code, state code, exception
' number and type. Each public method opens the shared BancoDeDados connection, runs a check
' through _acessoPermitido, calls the data-access object built by FabricaDeDados, and closes the
' connection in a Finally block. The Friend methods whose names begin with an underscore skip the
' open and close, so a caller that already holds the connection can reuse it. Reads turn each
' DbDataReader row into an ImpostoIBPTBO bound to the same BancoDeDados. Writes hand that
' connection to each object through DefinirBDados and let the object persist itself. Salvar and
' Excluir run inside a new TransactionScope, while Incluir and Alterar do not.
Imports Newtonsoft.Json
Imports BriviLio.Valor.Comum
Public Class ImpostoIBPTBP

    Public Delegate Sub AndamentoImpostoIBPTEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoImpostoIBPT As AndamentoImpostoIBPTEventHandler


    ''' <summary>
    ''' Connection wrapper used by every method of this instance. It is also given to each
    ''' ImpostoIBPTBO that is created or saved here, so the objects read and write through the same
    ''' wrapper.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every call to _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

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
    ''' The parameterless constructor always throws. An instance can only be created with a module
    ''' and a user, or from inside the assembly with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()

        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ImpostoIBPTBP sem informar o módulo do Sistema")

    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument. A module value that is not listed in the Select Case leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Caixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Caixa, "")
            Case Enumerador.ModuloSistema.ComandaEletronica
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ComandaEletronica, "")
            Case Enumerador.ModuloSistema.Call_Center
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Call_Center, "")
            Case Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Gerencial, "")
            Case Enumerador.ModuloSistema.SuperControle
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SuperControle, "")
            Case Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.SocioTorcedor
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SocioTorcedor, "")
            Case Enumerador.ModuloSistema.ChecklistWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ChecklistWeb, "")
            Case Enumerador.ModuloSistema.Importacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Importacao, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller instead of creating one, so this object shares
    ''' that connection state. It pairs with the Friend _consultar and _obter, which neither open
    ''' nor close the connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Returns one object for every row the data-access query yields for the given filters. The
    ''' defaults are 0 for the three codes and -1 for the type. An empty result gives an empty list,
    ''' never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdNCM As Integer = 0, Optional ByVal CdUF As Integer = 0, Optional ByVal NoEx As Integer = 0, Optional ByVal NoTipo As Integer = -1) As List(Of ImpostoIBPTBO)

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        Dim drImpostoIBPT As Common.DbDataReader = Nothing
        Dim ImpostoIBPTBO As ImpostoIBPTBO
        Dim ListaImpostoIBPTBO As New List(Of ImpostoIBPTBO)

        Try

            ' The connection is opened before the check because _acessoPermitido loads the user
            ' through BDados, and the query then runs on the same open connection.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader stays open while the loop below consumes it and is closed only in the
            ' Finally block.
            drImpostoIBPT = ImpostoIBPTDAL._consultar(BDados, CdNCM, CdUF, NoEx, NoTipo)

            Do While drImpostoIBPT.Read()

                ' Each row becomes a new business object bound to this same BDados, so later calls
                ' on that object go through this connection wrapper.
                ImpostoIBPTBO = New ImpostoIBPTBO(BDados)

                With ImpostoIBPTBO

                    ' NULL columns map to fixed defaults: 0 for the codes and the checksum, -1 for
                    ' No_Tipo, and Nothing for the flag and the four rates. For example, a row
                    ' whose No_Tipo is NULL comes back with NoTipo = -1, the same value the
                    ' method's filters use as their default.
                    If Not drImpostoIBPT("Cd_NCM") Is DBNull.Value Then .CdNCM = drImpostoIBPT("Cd_NCM") Else .CdNCM = 0
                    If Not drImpostoIBPT("Cd_UF") Is DBNull.Value Then .CdUF = drImpostoIBPT("Cd_UF") Else .CdUF = 0
                    If Not drImpostoIBPT("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drImpostoIBPT("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not drImpostoIBPT("No_Ex") Is DBNull.Value Then .NoEx = drImpostoIBPT("No_Ex") Else .NoEx = 0
                    If Not drImpostoIBPT("No_Tipo") Is DBNull.Value Then .NoTipo = drImpostoIBPT("No_Tipo") Else .NoTipo = -1
                    If Not drImpostoIBPT("Tx_AliquotaEstadual") Is DBNull.Value Then .TxAliquotaEstadual = drImpostoIBPT("Tx_AliquotaEstadual") Else .TxAliquotaEstadual = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Is DBNull.Value Then .TxAliquotaFederalSeProdutoImportado = drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Else .TxAliquotaFederalSeProdutoImportado = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Is DBNull.Value Then .TxAliquotaFederalSeProdutoNacional = drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Else .TxAliquotaFederalSeProdutoNacional = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaMunicipal") Is DBNull.Value Then .TxAliquotaMunicipal = drImpostoIBPT("Tx_AliquotaMunicipal") Else .TxAliquotaMunicipal = Nothing
                    If Not drImpostoIBPT("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drImpostoIBPT("No_CheckSum") Else .NoCheckSum = 0

                End With

                ListaImpostoIBPTBO.Add(ImpostoIBPTBO)

            Loop


        Catch ex As Exception

            Throw ex

        Finally

            ' The Finally block runs on success and on error, so the connection is closed even
            ' when the check or the query throws.
            BDados.FecharConexao()

            If Not drImpostoIBPT Is Nothing Then
                drImpostoIBPT.Close()
            End If

        End Try

        Return ListaImpostoIBPTBO

    End Function
    ''' <summary>
    ''' Looks up a single record by its four keys and returns Nothing when the reader has no row.
    ''' Only the first row is read, so any further rows the query returns are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As ImpostoIBPTBO

        ' The call is rejected only when all four keys hold their defaults. With And, all four
        ' comparisons are evaluated. For example, CdNCM = 0, CdUF = 0, NoEx = 0 and NoTipo = 0
        ' passes, because NoTipo differs from -1.
        If CdNCM = 0 And CdUF = 0 And NoEx = 0 And NoTipo = -1 Then
            Throw New Exception("Erro na consulta da ImpostoIBPT, não foi informado o código para pesquisa")
        End If

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        Dim drImpostoIBPT As Common.DbDataReader = Nothing
        Dim ImpostoIBPTBO As ImpostoIBPTBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drImpostoIBPT = ImpostoIBPTDAL._obter(BDados, CdNCM, CdUF, NoEx, NoTipo)

            If drImpostoIBPT.Read() Then

                ' Uses the same NULL-to-default mapping as Consultar, so a record from Obter and
                ' one from Consultar carry the same default values.
                ImpostoIBPTBO = New ImpostoIBPTBO(BDados)

                With ImpostoIBPTBO

                    If Not drImpostoIBPT("Cd_NCM") Is DBNull.Value Then .CdNCM = drImpostoIBPT("Cd_NCM") Else .CdNCM = 0
                    If Not drImpostoIBPT("Cd_UF") Is DBNull.Value Then .CdUF = drImpostoIBPT("Cd_UF") Else .CdUF = 0
                    If Not drImpostoIBPT("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drImpostoIBPT("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not drImpostoIBPT("No_Ex") Is DBNull.Value Then .NoEx = drImpostoIBPT("No_Ex") Else .NoEx = 0
                    If Not drImpostoIBPT("No_Tipo") Is DBNull.Value Then .NoTipo = drImpostoIBPT("No_Tipo") Else .NoTipo = -1
                    If Not drImpostoIBPT("Tx_AliquotaEstadual") Is DBNull.Value Then .TxAliquotaEstadual = drImpostoIBPT("Tx_AliquotaEstadual") Else .TxAliquotaEstadual = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Is DBNull.Value Then .TxAliquotaFederalSeProdutoImportado = drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Else .TxAliquotaFederalSeProdutoImportado = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Is DBNull.Value Then .TxAliquotaFederalSeProdutoNacional = drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Else .TxAliquotaFederalSeProdutoNacional = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaMunicipal") Is DBNull.Value Then .TxAliquotaMunicipal = drImpostoIBPT("Tx_AliquotaMunicipal") Else .TxAliquotaMunicipal = Nothing
                    If Not drImpostoIBPT("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drImpostoIBPT("No_CheckSum") Else .NoCheckSum = 0

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

            If Not drImpostoIBPT Is Nothing Then
                drImpostoIBPT.Close()
            End If

        End Try

        Return ImpostoIBPTBO

    End Function
    ''' <summary>
    ''' Maps rows in the same way as Consultar but does not open or close BDados. The caller must
    ''' already have the connection open, for example when this object was built with the Friend
    ''' constructor around a connection that is in use.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdNCM As Integer = 0, Optional ByVal CdUF As Integer = 0, Optional ByVal NoEx As Integer = 0, Optional ByVal NoTipo As Integer = -1) As List(Of ImpostoIBPTBO)

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        Dim drImpostoIBPT As Common.DbDataReader = Nothing
        Dim ImpostoIBPTBO As ImpostoIBPTBO
        Dim ListaImpostoIBPTBO As New List(Of ImpostoIBPTBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drImpostoIBPT = ImpostoIBPTDAL._consultar(BDados, CdNCM, CdUF, NoEx, NoTipo)

            Do While drImpostoIBPT.Read()

                ImpostoIBPTBO = New ImpostoIBPTBO(BDados)

                With ImpostoIBPTBO
                    If Not drImpostoIBPT("Cd_NCM") Is DBNull.Value Then .CdNCM = drImpostoIBPT("Cd_NCM") Else .CdNCM = 0
                    If Not drImpostoIBPT("Cd_UF") Is DBNull.Value Then .CdUF = drImpostoIBPT("Cd_UF") Else .CdUF = 0
                    If Not drImpostoIBPT("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drImpostoIBPT("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not drImpostoIBPT("No_Ex") Is DBNull.Value Then .NoEx = drImpostoIBPT("No_Ex") Else .NoEx = 0
                    If Not drImpostoIBPT("No_Tipo") Is DBNull.Value Then .NoTipo = drImpostoIBPT("No_Tipo") Else .NoTipo = -1
                    If Not drImpostoIBPT("Tx_AliquotaEstadual") Is DBNull.Value Then .TxAliquotaEstadual = drImpostoIBPT("Tx_AliquotaEstadual") Else .TxAliquotaEstadual = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Is DBNull.Value Then .TxAliquotaFederalSeProdutoImportado = drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Else .TxAliquotaFederalSeProdutoImportado = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Is DBNull.Value Then .TxAliquotaFederalSeProdutoNacional = drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Else .TxAliquotaFederalSeProdutoNacional = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaMunicipal") Is DBNull.Value Then .TxAliquotaMunicipal = drImpostoIBPT("Tx_AliquotaMunicipal") Else .TxAliquotaMunicipal = Nothing
                    If Not drImpostoIBPT("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drImpostoIBPT("No_CheckSum") Else .NoCheckSum = 0
                End With

                ListaImpostoIBPTBO.Add(ImpostoIBPTBO)

            Loop

        Catch ex As Exception

            Throw ex

        Finally

            ' Only the reader is closed here; the connection is left in the state the caller put
            ' it in.
            If Not drImpostoIBPT Is Nothing Then
                drImpostoIBPT.Close()
            End If

        End Try

        Return ListaImpostoIBPTBO

    End Function
    ''' <summary>
    ''' Friend counterpart of Obter. It has the same key guard and maps only the first row, and it
    ''' leaves opening and closing the connection to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdNCM As Integer, ByRef CdUF As Integer, ByRef NoEx As Integer, ByRef NoTipo As Integer) As ImpostoIBPTBO

        ' Same rule as in Obter: the call throws only when all four keys are at their defaults
        ' together.
        If CdNCM = 0 And CdUF = 0 And NoEx = 0 And NoTipo = -1 Then
            Throw New Exception("Erro na consulta da ImpostoIBPT, não foi informado o código para pesquisa")
        End If

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        Dim drImpostoIBPT As Common.DbDataReader = Nothing
        Dim ImpostoIBPTBO As ImpostoIBPTBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drImpostoIBPT = ImpostoIBPTDAL._obter(BDados, CdNCM, CdUF, NoEx, NoTipo)


            If drImpostoIBPT.Read() Then

                ImpostoIBPTBO = New ImpostoIBPTBO(BDados)

                With ImpostoIBPTBO
                    If Not drImpostoIBPT("Cd_NCM") Is DBNull.Value Then .CdNCM = drImpostoIBPT("Cd_NCM") Else .CdNCM = 0
                    If Not drImpostoIBPT("Cd_UF") Is DBNull.Value Then .CdUF = drImpostoIBPT("Cd_UF") Else .CdUF = 0
                    If Not drImpostoIBPT("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = drImpostoIBPT("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not drImpostoIBPT("No_Ex") Is DBNull.Value Then .NoEx = drImpostoIBPT("No_Ex") Else .NoEx = 0
                    If Not drImpostoIBPT("No_Tipo") Is DBNull.Value Then .NoTipo = drImpostoIBPT("No_Tipo") Else .NoTipo = -1
                    If Not drImpostoIBPT("Tx_AliquotaEstadual") Is DBNull.Value Then .TxAliquotaEstadual = drImpostoIBPT("Tx_AliquotaEstadual") Else .TxAliquotaEstadual = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Is DBNull.Value Then .TxAliquotaFederalSeProdutoImportado = drImpostoIBPT("Tx_AliquotaFederalSeProdutoImportado") Else .TxAliquotaFederalSeProdutoImportado = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Is DBNull.Value Then .TxAliquotaFederalSeProdutoNacional = drImpostoIBPT("Tx_AliquotaFederalSeProdutoNacional") Else .TxAliquotaFederalSeProdutoNacional = Nothing
                    If Not drImpostoIBPT("Tx_AliquotaMunicipal") Is DBNull.Value Then .TxAliquotaMunicipal = drImpostoIBPT("Tx_AliquotaMunicipal") Else .TxAliquotaMunicipal = Nothing
                    If Not drImpostoIBPT("No_CheckSum") Is DBNull.Value Then .NoCheckSum = drImpostoIBPT("No_CheckSum") Else .NoCheckSum = 0
                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            If Not drImpostoIBPT Is Nothing Then
                drImpostoIBPT.Close()
            End If

        End Try

        Return ImpostoIBPTBO

    End Function
    ''' <summary>
    ''' Salva a lista ImpostoIBPT.  A exclusão das ImpostoIBPT é feita logicamente (ImpostoIBPTBO.Excluir = True)
    ''' </summary>
    ''' <param name="ImpostoIBPTBO">Lista de ImpostoIBPT. Se a ImpostoIBPT estiver marcada como Excluida, ela será excluida</param>
    Public Sub Salvar(ByRef ImpostoIBPTBO As List(Of ImpostoIBPTBO))

        ' The permission check runs on a plain connection, which is then closed. A fresh
        ' connection is opened inside a TransactionScope, so every save in the loop belongs to one
        ' new transaction.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection is closed before the scope is created so that the next AbrirConexao
            ' happens inside the transaction scope rather than before it.
            BDados.FecharConexao()

            ' RequiresNew starts a new transaction even when the caller already has an ambient
            ' one. If any item throws, Complete is never reached, and disposing the scope rolls
            ' back every write made in the loop.
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each ImpostoIBPTLoop As ImpostoIBPTBO In ImpostoIBPTBO

                    ' Objects whose FoiAtualizado returns False are skipped. A list of untouched
                    ' objects therefore performs no writes but still completes an empty scope.
                    If ImpostoIBPTLoop.FoiAtualizado() Then
                        ' Each object gets this instance's BDados before saving, so its write uses
                        ' the connection opened inside the scope.
                        ImpostoIBPTLoop.DefinirBDados(BDados)
                        ImpostoIBPTLoop._salvar()
                    End If

                Next

                TX.Complete()

            End Using

        Catch ex As Exception

            Throw (ex)

        Finally

            ' Closes the connection on every path, including a failed permission check and a
            ' rolled-back scope.
            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Salva a ImpostoIBPT.  A exclusão da ImpostoIBPT é feita logicamente (ImpostoIBPTBO.Excluir = True)
    ''' </summary> 
    ''' <param name="ImpostoIBPTBO">ImpostoIBPT. Se a ImpostoIBPT estiver marcada como Excluido, ela será excluida</param>
    Public Sub Salvar(ByRef ImpostoIBPTBO As ImpostoIBPTBO)

        ' Follows the same check, close, scope and reopen sequence as the list overload. This
        ' overload does not consult FoiAtualizado before calling _salvar.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()


            ' A single object still gets its own RequiresNew scope, so its save commits or rolls
            ' back independently of any caller transaction.
            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ImpostoIBPTBO.DefinirBDados(BDados)
                ImpostoIBPTBO._salvar()

                TX.Complete()

            End Using

        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Opens the connection only for the permission check, which uses "Alterar" rather than
    ''' "Incluir". The returned object is bound to BDados, whose connection the Finally block closes
    ''' before the caller receives the object.
    ''' </summary>
    Public Function Novo() As ImpostoIBPTBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ImpostoIBPTBO(BDados)

        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Function
    ''' <summary>
    ''' Inclui a ImpostoIBPT
    ''' </summary>
    ''' <param name="ImpostoIBPT"></param>
    Public Function Incluir(ByRef ImpostoIBPT As ImpostoIBPTBO) As Integer


        ' Runs without a TransactionScope, so the insert is not grouped with other writes. The
        ' Integer returned is whatever _incluir yields, passed through unchanged.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The object is rebound to this instance's BDados so the insert uses the connection
            ' just opened, whatever wrapper the object held before.
            ImpostoIBPT.DefinirBDados(BDados)

            Return ImpostoIBPT._incluir()


        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Function
    ''' <summary>
    ''' Altera a ImpostoIBPT
    ''' </summary>
    ''' <param name="ImpostoIBPT"></param>
    Public Sub Alterar(ByRef ImpostoIBPT As ImpostoIBPTBO)

        ' Like Incluir, the update runs on the open connection without a TransactionScope and
        ' without a FoiAtualizado check. The object is rebound to this instance's BDados first.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ImpostoIBPT.DefinirBDados(BDados)

            ImpostoIBPT._alterar()

        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Exclui a lista de ImpostoIBPT. 
    ''' </summary>
    ''' <param name="ImpostoIBPTBO">Lista de ImpostoIBPT.</param>
    ''' <param name="IcSincronizando">Indica se o processo está sendo executado por sincronização</param>
    ''' <remarks>A ImpostoIBPT só poderá ser excluida se não possuir vendas ou recebimentos</remarks>
    Public Sub Excluir(ByRef ImpostoIBPTBO As List(Of ImpostoIBPTBO), Optional ByVal IcSincronizando As Boolean = False)

        ' Unlike the list form of Salvar, every object in the list is passed to _excluir whether
        ' or not it changed. All deletions share one RequiresNew scope, so one failure rolls back
        ' the whole list.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed so that the reopen below happens inside the scope, as in Salvar.
            BDados.FecharConexao()

            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each ImpostoIBPT As ImpostoIBPTBO In ImpostoIBPTBO
                    ' Rebinding before each _excluir makes every deletion use the connection
                    ' opened inside the scope.
                    ImpostoIBPT.DefinirBDados(BDados)
                    ImpostoIBPT._excluir()
                Next

                TX.Complete()

            End Using

        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Exclui a ImpostoIBPT.
    ''' </summary>
    ''' <param name="ImpostoIBPTBO">A ImpostoIBPT</param>
    ''' <param name="IcSincronizando">Indica se o processo está sendo executado por sincronização</param>
    ''' <remarks>A ImpostoIBPT só poderá ser excluida se não possuir vendas ou recebimentos</remarks>
    Public Sub Excluir(ByRef ImpostoIBPTBO As ImpostoIBPTBO, Optional ByVal IcSincronizando As Boolean = False)

        ' Deletes one object inside its own RequiresNew scope, using the same check, close and
        ' reopen sequence as the list overload.
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using TX As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ImpostoIBPTBO.DefinirBDados(BDados)
                ImpostoIBPTBO._excluir()

                TX.Complete()

            End Using

        Catch ex As Exception

            Throw (ex)

        Finally

            BDados.FecharConexao()

        End Try

    End Sub
    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with usuarioVO and BDados before deciding, so
    ''' BDados must be usable at that point. Each of the five listed method names returns True. Any
    ''' other name throws ErroGenericoException instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False
        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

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

            Case Else
                ' The message includes the requested name. Within this class, callers pass only
                ' "Consultar", "Incluir", "Alterar" and "Excluir", all of which are matched above.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function
    ''' <summary>
    ''' Calls the data-access method with the current BDados directly. There is no permission check
    ''' and no open or close of the connection, so the caller decides the connection and transaction
    ''' state.
    ''' </summary>
    Public Sub _apagarTodosRegistroImpostoIBPT()

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        ImpostoIBPTDAL._apagarTodosRegistroImpostoIBPT(BDados)
    End Sub
    ''' <summary>
    ''' Like _apagarTodosRegistroImpostoIBPT, this delegates straight to the data-access object with
    ''' BDados. It has no permission check and no connection handling of its own.
    ''' </summary>
    Public Sub _zerarTabelaIBPTDiesel()

        Dim ImpostoIBPTDAL As IImpostoIBPTDAL = FabricaDeDados.FabricarImpostoIBPTDAL
        ImpostoIBPTDAL._zerarTabelaIBPTDiesel(BDados)
    End Sub

End Class
