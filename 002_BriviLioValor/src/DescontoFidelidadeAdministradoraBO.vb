' Holds one loyalty-program discount record in memory, identified by the pair
' CdDescontoFidelidadeAdministradora and CdPessoaUsuaria, and persists it through data-access
' objects that FabricaDeDados creates fresh for each operation. Property setters raise a dirty
' flag only when a value really changes, and _consultar fills the fields from a data reader and
' then clears that flag. Saving starts at _salvar, which picks insert or update from
' NoEdicaoObjeto or from an existence check. Before an update, _validar compares the stored
' checksum with NoCheckSum, and _registroFoiAlterado skips updates whose data already matches the
' database. Public methods open the shared BancoDeDados connection, call a Friend counterpart that
' assumes it is open, close it in Finally, and read the linked NotaSaida and Abastecimento rows
' for this discount.
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador
Public Class DescontoFidelidadeAdministradoraBO

    Private _conexao As System.Data.Common.DbConnection

    ''' <summary>
    ''' Persisted columns. Each one is exposed through a property whose setter sets _icFoiAtualizado
    ''' only when the incoming value differs from the current one.
    ''' </summary>
    Private _cdDescontoFidelidadeAdministradora As Integer
    Private _cdPessoaUsuaria As Integer
    Private _cdProgramaFidelidadeAdministradora As Integer
    Private _dsCPFCliente As String
    Private _dsIdentificacaoVenda As String
    Private _dsJSon As String
    Private _dtDescontoFidelidadeAdministradora As Date
    Private _icSincronizado As Boolean
    ''' <summary>
    ''' Uses -1 rather than 0 as its empty marker, both in Limpar and when the No_BDFezAtualizacao
    ''' column comes back NULL.
    ''' </summary>
    Private _noBDFezAtualizacao As Integer
    Private _noStatus As Integer
    Private _vlCompra As Decimal
    Private _vlDesconto As Decimal
    Private _dsJSonConfirmacao As String
    Private _dsIdentificacaoVendaConfirmacao As String

    ''' <summary>
    ''' Control state rather than record data: these setters never touch _icFoiAtualizado, and
    ''' _objetoEIgual never compares these fields.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses insert or update in _salvar, and in Alteracao mode also turns on the checksum check
    ''' in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once without any checks.
    ''' </summary>
    Private _icSincronizando As Boolean

    ''' <summary>
    ''' Shared database object given to the constructor or to DefinirBDados. Every DAL call and
    ''' every child object built here receives this same instance.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag. It starts False, every change-detecting setter sets it, and only _consultar
    ''' clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

#Region "Propriedades"

    ''' <summary>
    ''' First half of the composite key. Together with CdPessoaUsuaria it selects the row in
    ''' _consultar, _existe, _excluir, _obterNoCheckSum and the NotaSaida and Abastecimento lists.
    ''' </summary>
    Property CdDescontoFidelidadeAdministradora() As Integer
        Get
            Return _cdDescontoFidelidadeAdministradora
        End Get
        Set(ByVal var As Integer)
            ' Comparing before assigning means that writing back an identical value, such as a
            ' reload returning the same data, leaves the dirty flag as it was.
            If Not _cdDescontoFidelidadeAdministradora = var Then
                _cdDescontoFidelidadeAdministradora = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second half of the composite key. 0 counts as "not informed", and _consultar rejects it.
    ''' </summary>
    Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal var As Integer)
            If Not _cdPessoaUsuaria = var Then
                _cdPessoaUsuaria = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property CdProgramaFidelidadeAdministradora() As Integer
        Get
            Return _cdProgramaFidelidadeAdministradora
        End Get
        Set(ByVal var As Integer)
            If Not _cdProgramaFidelidadeAdministradora = var Then
                _cdProgramaFidelidadeAdministradora = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property DsCPFCliente() As String
        Get
            Return _dsCPFCliente
        End Get
        Set(ByVal var As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them does not mark the object dirty.
            If Not _dsCPFCliente = var Then
                _dsCPFCliente = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property DsIdentificacaoVenda() As String
        Get
            Return _dsIdentificacaoVenda
        End Get
        Set(ByVal var As String)
            If Not _dsIdentificacaoVenda = var Then
                _dsIdentificacaoVenda = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property DsJSon() As String
        Get
            Return _dsJSon
        End Get
        Set(ByVal var As String)
            If Not _dsJSon = var Then
                _dsJSon = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue serves as the "no date" value, both in Limpar and when the column is NULL.
    ''' </summary>
    Property DtDescontoFidelidadeAdministradora() As Date
        Get
            Return _dtDescontoFidelidadeAdministradora
        End Get
        Set(ByVal var As Date)
            If Not _dtDescontoFidelidadeAdministradora = var Then
                _dtDescontoFidelidadeAdministradora = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal var As Boolean)
            If Not _icSincronizado = var Then
                _icSincronizado = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not compared in _objetoEIgual, so a change to this field alone does not make
    ''' _registroFoiAlterado report a difference.
    ''' </summary>
    Property NoBDFezAtualizacao() As Integer
        Get
            Return _noBDFezAtualizacao
        End Get
        Set(ByVal var As Integer)
            If Not _noBDFezAtualizacao = var Then
                _noBDFezAtualizacao = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoStatus() As Integer
        Get
            Return _noStatus
        End Get
        Set(ByVal var As Integer)
            If Not _noStatus = var Then
                _noStatus = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlCompra() As Decimal
        Get
            Return _vlCompra
        End Get
        Set(ByVal var As Decimal)
            If Not _vlCompra = var Then
                _vlCompra = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property VlDesconto() As Decimal
        Get
            Return _vlDesconto
        End Get
        Set(ByVal var As Decimal)
            If Not _vlDesconto = var Then
                _vlDesconto = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Property DsJSonConfirmacao() As String
        Get
            Return _dsJSonConfirmacao
        End Get
        Set(ByVal var As String)
            If Not _dsJSonConfirmacao = var Then
                _dsJSonConfirmacao = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property DsIdentificacaoVendaConfirmacao() As String
        Get
            Return _dsIdentificacaoVendaConfirmacao
        End Get
        Set(ByVal var As String)
            If Not _dsIdentificacaoVendaConfirmacao = var Then
                _dsIdentificacaoVendaConfirmacao = var
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Plain setter with no dirty tracking. The value is loaded from No_CheckSum and compared
    ''' against the database in _validar.
    ''' </summary>
    Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal var As Integer)
            _noCheckSum = var
        End Set
    End Property

    Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal var As TipoEdicao)
            _noEdicaoObjeto = var
        End Set
    End Property

    Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal var As Boolean)
            _icSincronizando = var
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the database object can only be replaced through DefinirBDados.
    ''' </summary>
    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Writes the backing fields directly, bypassing the setters, so the dirty flag keeps whatever
    ''' value it had. Nothing on Integer, Boolean and Decimal fields yields 0, False and 0.
    ''' NoEdicaoObjeto, IcSincronizando and BDados are left untouched.
    ''' </summary>
    Public Sub Limpar()
        _cdDescontoFidelidadeAdministradora = Nothing
        _cdPessoaUsuaria = Nothing
        _cdProgramaFidelidadeAdministradora = Nothing
        _dsCPFCliente = String.Empty
        _dsIdentificacaoVenda = String.Empty
        _dsJSon = String.Empty
        _dtDescontoFidelidadeAdministradora = Date.MinValue
        _icSincronizado = Nothing
        _noBDFezAtualizacao = -1
        _noStatus = Nothing
        _vlCompra = Nothing
        _vlDesconto = Nothing
        _dsJSonConfirmacao = String.Empty
        _dsIdentificacaoVendaConfirmacao = String.Empty
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database object used by every later DAL call, including those made from clones
    ''' created afterwards.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Friend constructor, so instances are created only inside this assembly and always start
    ''' bound to a database object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Métodos Friend"

    ''' <summary>
    ''' Loads the row for the current key pair into this instance. It expects BDados to be open
    ''' already: the public wrappers open it, and inside _registroFoiAlterado the caller's
    ''' connection is reused.
    ''' </summary>
    Friend Sub _consultar()

        ' A key of 0 (also the value after Limpar) is treated as missing, and the method fails
        ' before any database access.
        If CdDescontoFidelidadeAdministradora = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradora, não foi informado o código para pesquisa")
        End If

        Dim dal As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try
            ' Only the two key values are meaningful here. The remaining parameters receive 0,
            ' empty strings and Date.MinValue.
            dr = dal._consultar(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria, 0, "", "", Date.MinValue, 0, 0, 0, 0, Date.MinValue, Date.MinValue)
            ' Only the first row is read. If there is none, every field keeps its previous value.
            If dr.Read Then

                If Not dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                    CdDescontoFidelidadeAdministradora = CType(dr("Cd_DescontoFidelidadeAdministradora"), Integer)
                Else
                    ' Assigning Nothing to an Integer property stores 0, which makes NULL and 0
                    ' indistinguishable after the load.
                    CdDescontoFidelidadeAdministradora = Nothing
                End If
                If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                    CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                Else
                    CdPessoaUsuaria = Nothing
                End If
                If Not dr("Cd_ProgramaFidelidadeAdministradora") Is DBNull.Value Then
                    CdProgramaFidelidadeAdministradora = CType(dr("Cd_ProgramaFidelidadeAdministradora"), Integer)
                Else
                    CdProgramaFidelidadeAdministradora = Nothing
                End If
                If Not dr("Ds_CPFCliente") Is DBNull.Value Then
                    DsCPFCliente = CType(dr("Ds_CPFCliente"), String)
                Else
                    DsCPFCliente = String.Empty
                End If
                If Not dr("Ds_IdentificacaoVenda") Is DBNull.Value Then
                    DsIdentificacaoVenda = CType(dr("Ds_IdentificacaoVenda"), String)
                Else
                    DsIdentificacaoVenda = String.Empty
                End If
                If Not dr("Ds_JSon") Is DBNull.Value Then
                    DsJSon = CType(dr("Ds_JSon"), String)
                Else
                    DsJSon = String.Empty
                End If
                If Not dr("Dt_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                    DtDescontoFidelidadeAdministradora = CType(dr("Dt_DescontoFidelidadeAdministradora"), Date)
                Else
                    DtDescontoFidelidadeAdministradora = Date.MinValue
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    IcSincronizado = Nothing
                End If
                If Not dr("No_BDFezAtualizacao") Is DBNull.Value Then
                    NoBDFezAtualizacao = CType(dr("No_BDFezAtualizacao"), Integer)
                Else
                    ' Keeps the same -1 empty marker that Limpar uses for this field.
                    NoBDFezAtualizacao = -1
                End If
                If Not dr("No_Status") Is DBNull.Value Then
                    NoStatus = CType(dr("No_Status"), Integer)
                Else
                    NoStatus = Nothing
                End If
                If Not dr("Vl_Compra") Is DBNull.Value Then
                    VlCompra = CType(dr("Vl_Compra"), Decimal)
                Else
                    VlCompra = Nothing
                End If
                If Not dr("Vl_Desconto") Is DBNull.Value Then
                    VlDesconto = CType(dr("Vl_Desconto"), Decimal)
                Else
                    VlDesconto = Nothing
                End If
                If Not dr("Ds_JSonConfirmacao") Is DBNull.Value Then
                    DsJSonConfirmacao = CType(dr("Ds_JSonConfirmacao"), String)
                Else
                    DsJSonConfirmacao = String.Empty
                End If
                If Not dr("Ds_IdentificacaoVendaConfirmacao") Is DBNull.Value Then
                    DsIdentificacaoVendaConfirmacao = CType(dr("Ds_IdentificacaoVendaConfirmacao"), String)
                Else
                    DsIdentificacaoVendaConfirmacao = String.Empty
                End If
                ' Loaded so that a later update in Alteracao mode can be checked against the
                ' checksum currently stored.
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    NoCheckSum = Nothing
                End If

            End If
            ' Cleared after the load because every setter call above marks the object dirty. It is
            ' also cleared when no row was found.
            _icFoiAtualizado = False
        Catch exErroBanco As Exception
            Throw exErroBanco
        Finally
            ' The reader is closed in Finally, so it is released even when a cast or a column
            ' lookup throws.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for persisting. Inclusao always inserts and Alteracao always updates. Any other
    ''' mode asks the database whether the key pair exists and chooses accordingly.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If NoEdicaoObjeto = TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = TipoEdicao.Alteracao Then
                _alterar()
            Else
                ' In this branch NoEdicaoObjeto is not Alteracao, so the update that follows skips
                ' the checksum comparison in _validar.
                Dim DAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
                If DAL._existe(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Inserts the record and returns its key. A missing key is obtained from the DAL before
    ''' validation, so the inserted row carries it.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try

            Dim dal As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
            ' 0 means "no key yet". For example, a fresh object after Limpar gets its identifier
            ' here, while a caller-supplied nonzero key is kept as is.
            If CdDescontoFidelidadeAdministradora = 0 Then
                CdDescontoFidelidadeAdministradora = _consultarIdentificadorDescontoFidelidadeAdministradora(dal)
            End If

            _validar()

            ' Passes the whole object, so the DAL reads the current property values at this
            ' moment.
            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdDescontoFidelidadeAdministradora

    End Function

    ''' <summary>
    ''' Validation runs first, so a stale checksum is rejected before any read-back. The DAL update
    ''' runs only if the database copy differs from this object.
    ''' </summary>
    Friend Function _alterar() As Object
        Try

            _validar()

            Dim dal As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Deletes by the composite key alone, with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dal As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
            dal._excluir(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Clones this object, reloads the clone from the database with the same keys, and compares the
    ''' two. For example, if VlDesconto is 10 here and 8 is stored, the clone ends with 8, the
    ''' comparison fails and True is returned. If no row is found, the clone keeps the copied
    ''' values, compares equal and False is returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        Dim _DescontoFidelidadeAdministradora As DescontoFidelidadeAdministradoraBO = _clonarObjeto()
        _DescontoFidelidadeAdministradora._consultar()

        Return Not (_objetoEIgual(_DescontoFidelidadeAdministradora))

    End Function

    ''' <summary>
    ''' Copies the fourteen persisted properties but not NoCheckSum, NoEdicaoObjeto or
    ''' IcSincronizando. The copy shares the same BDados instance.
    ''' </summary>
    Friend Function _clonarObjeto() As DescontoFidelidadeAdministradoraBO

        Dim x As New DescontoFidelidadeAdministradoraBO(BDados)

        With x
            .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora
            .DsCPFCliente = DsCPFCliente
            .DsIdentificacaoVenda = DsIdentificacaoVenda
            .DsJSon = DsJSon
            .DtDescontoFidelidadeAdministradora = DtDescontoFidelidadeAdministradora
            .IcSincronizado = IcSincronizado
            .NoBDFezAtualizacao = NoBDFezAtualizacao
            .NoStatus = NoStatus
            .VlCompra = VlCompra
            .VlDesconto = VlDesconto
            .DsJSonConfirmacao = DsJSonConfirmacao
            .DsIdentificacaoVendaConfirmacao = DsIdentificacaoVendaConfirmacao
        End With

        Return x

    End Function

    ''' <summary>
    ''' Compares thirteen fields in order and returns False at the first difference.
    ''' NoBDFezAtualizacao and NoCheckSum are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal DescontoFidelidadeAdministradoraBO As DescontoFidelidadeAdministradoraBO) As Boolean

        With DescontoFidelidadeAdministradoraBO

            If Not .CdDescontoFidelidadeAdministradora = CdDescontoFidelidadeAdministradora Then
                Return False
            ElseIf Not .CdPessoaUsuaria = CdPessoaUsuaria Then
                Return False
            ElseIf Not .CdProgramaFidelidadeAdministradora = CdProgramaFidelidadeAdministradora Then
                Return False
            ElseIf Not .DsCPFCliente = DsCPFCliente Then
                Return False
            ElseIf Not .DsIdentificacaoVenda = DsIdentificacaoVenda Then
                Return False
            ElseIf Not .DsJSon = DsJSon Then
                Return False
            ElseIf Not .DtDescontoFidelidadeAdministradora = DtDescontoFidelidadeAdministradora Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf Not .NoStatus = NoStatus Then
                Return False
            ElseIf Not .VlCompra = VlCompra Then
                Return False
            ElseIf Not .VlDesconto = VlDesconto Then
                Return False
            ElseIf Not .DsJSonConfirmacao = DsJSonConfirmacao Then
                Return False
            ElseIf Not .DsIdentificacaoVendaConfirmacao = DsIdentificacaoVendaConfirmacao Then
                Return False
            Else
                Return True
            End If

        End With

    End Function

    ''' <summary>
    ''' Asks the DAL for a new identifier using the shared database object. It is called only from
    ''' _incluir, when the key is still 0.
    ''' </summary>
    Private Function _consultarIdentificadorDescontoFidelidadeAdministradora(ByRef dal As IDescontoFidelidadeAdministradoraDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Collects validation failures in exs and throws a single ErroValidacaoException if any were
    ''' found. The only check performed is the checksum comparison for updates.
    ''' </summary>
    Private Sub _validar()
        Dim DAL As IDescontoFidelidadeAdministradoraDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraDAL()
        Dim exs As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False
        Dim no_BDStatusAtualizacao As Integer

        ' Synchronization saves skip every check, including the checksum comparison.
        If IcSincronizando Then
            Exit Sub
        End If

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' Reads the checksum currently stored for this key pair. For example, if this object
            ' was loaded with 5 and the database now holds 6, the values differ and the update is
            ' refused until the record is queried again.
            no_BDStatusAtualizacao = DAL._obterNoCheckSum(BDados, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)
            If Not no_BDStatusAtualizacao = NoCheckSum Then
                exs.Add(New ExceptionValidacaoVO("CdDescontoFidelidadeAdministradora", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        If existeErro Then
            ' The message names the record key, and the per-field details travel in exs.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdDescontoFidelidadeAdministradora.ToString), Nothing, exs)
        End If

    End Sub

#Region "Métodos Públicos 'BDados'"

    ''' <summary>
    ''' Opens the connection, looks up one NotaSaida link by the given arguments, and closes the
    ''' connection in Finally even when the lookup throws.
    ''' </summary>
    Public Function ObterDescontoFidelidadeAdministradoraNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As DescontoFidelidadeAdministradoraNotaSaidaBO

        Try
            BDados.AbrirConexao()
            Return _obterDescontoFidelidadeAdministradoraNotaSaida(CdPessoaUsuaria, CdTipoNF, NoNota)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Same open/call/close pattern as above, listing the NotaSaida links for this object's current
    ''' key pair.
    ''' </summary>
    Public Function ConsultarDescontoFidelidadeAdministradoraNotaSaida() As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)

        Try
            BDados.AbrirConexao()
            Return _consultarDescontoFidelidadeAdministradoraNotaSaida()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Requires an open connection. It filters on this object's two keys, passes 0 for the other
    ''' two parameters, and builds one child object per row that shares BDados. An empty result
    ''' gives an empty list, not Nothing.
    ''' </summary>
    Friend Function _consultarDescontoFidelidadeAdministradoraNotaSaida() As List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)

        Dim dal As IDescontoFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of DescontoFidelidadeAdministradoraNotaSaidaBO)

        Try

            dr = dal._consultar(BDados,
                                CdDescontoFidelidadeAdministradora,
                                CdPessoaUsuaria,
                                0,
                                0
                                )
            Do While dr.Read()

                Dim x As New DescontoFidelidadeAdministradoraNotaSaidaBO(BDados)

                With x
                    If Not dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(dr("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Cd_TipoNF") Is DBNull.Value Then
                        ' Cd_TipoNF is cast to Byte, so the column value must fit in 0 to 255.
                        .CdTipoNF = CType(dr("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If Not dr("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                _lista.Add(x)

            Loop

        Catch exErroBanco As Exception
            Throw exErroBanco
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _lista

    End Function

    ''' <summary>
    ''' The parameters share names with this object's properties and shadow them here, so the checks
    ''' and the DAL call use the arguments, not the current record. All three must be nonzero.
    ''' </summary>
    Friend Function _obterDescontoFidelidadeAdministradoraNotaSaida(ByVal CdPessoaUsuaria As Integer, ByVal CdTipoNF As Integer, ByVal NoNota As Integer) As DescontoFidelidadeAdministradoraNotaSaidaBO

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o CdPessoaUsuaria para pesquisa")
        End If
        If CdTipoNF = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o CdTipoNF para pesquisa")
        End If
        If NoNota = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraNotaSaida, não foi informado o NoNota para pesquisa")
        End If

        Dim dal As IDescontoFidelidadeAdministradoraNotaSaidaDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraNotaSaidaDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _obj As DescontoFidelidadeAdministradoraNotaSaidaBO = Nothing

        Try

            ' Only the first matching row is used. _obj stays Nothing when nothing matches, and
            ' the caller receives Nothing.
            dr = dal._obter(BDados, CdPessoaUsuaria, CdTipoNF, NoNota)

            If dr.Read() Then
                Dim x As New DescontoFidelidadeAdministradoraNotaSaidaBO(BDados)

                With x
                    If Not dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(dr("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Cd_TipoNF") Is DBNull.Value Then
                        .CdTipoNF = CType(dr("Cd_TipoNF"), Byte)
                    Else
                        .CdTipoNF = Nothing
                    End If
                    If Not dr("No_Nota") Is DBNull.Value Then
                        .NoNota = CType(dr("No_Nota"), Integer)
                    Else
                        .NoNota = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With


                _obj = x

            End If

        Catch exErroBanco As Exception
            Throw exErroBanco
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _obj

    End Function

    ''' <summary>
    ''' Opens the connection, looks up one Abastecimento link, and closes the connection in Finally.
    ''' </summary>
    Public Function ObterDescontoFidelidadeAdministradoraAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As DescontoFidelidadeAdministradoraAbastecimentoBO

        Try
            BDados.AbrirConexao()
            Return _obterDescontoFidelidadeAdministradoraAbastecimento(CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Lists the Abastecimento links of the current key pair inside its own open/close cycle.
    ''' </summary>
    Public Function ConsultarDescontoFidelidadeAdministradoraAbastecimento() As List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)

        Try
            BDados.AbrirConexao()
            Return _consultarDescontoFidelidadeAdministradoraAbastecimento()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Requires an open connection. Each row becomes a child object sharing BDados, and no rows
    ''' give an empty list.
    ''' </summary>
    Friend Function _consultarDescontoFidelidadeAdministradoraAbastecimento() As List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)

        Dim dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _lista As New List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)

        Try

            ' Argument order differs from the NotaSaida list: 0 comes first in the Abastecimento
            ' position, followed by this object's discount key and person key.
            dr = dal._consultar(BDados,
                                0,
                                CdDescontoFidelidadeAdministradora,
                                CdPessoaUsuaria
                                )
            Do While dr.Read()

                Dim x As New DescontoFidelidadeAdministradoraAbastecimentoBO(BDados)

                With x
                    If Not dr("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CType(dr("Cd_Abastecimento"), Integer)
                    Else
                        .CdAbastecimento = Nothing
                    End If
                    If Not dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(dr("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = CType(dr("Vl_DescontoPorUnidade"), Decimal)
                    Else
                        .VlDescontoPorUnidade = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With

                _lista.Add(x)

            Loop

        Catch exErroBanco As Exception
            Throw exErroBanco
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return _lista

    End Function

    ''' <summary>
    ''' Parameters shadow this object's properties, so the lookup ignores the current record's keys.
    ''' Both arguments must be nonzero.
    ''' </summary>
    Friend Function _obterDescontoFidelidadeAdministradoraAbastecimento(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As DescontoFidelidadeAdministradoraAbastecimentoBO

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraAbastecimento, não foi informado o CdPessoaUsuaria para pesquisa")
        End If
        If CdAbastecimento = 0 Then
            Throw New Exception("Erro na consulta da DescontoFidelidadeAdministradoraAbastecimento, não foi informado o CdAbastecimento para pesquisa")
        End If

        Dim dal As IDescontoFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim _obj As DescontoFidelidadeAdministradoraAbastecimentoBO = Nothing

        Try

            ' The DAL takes CdAbastecimento before CdPessoaUsuaria, the reverse of this method's
            ' own parameter order.
            dr = dal._obter(BDados, CdAbastecimento, CdPessoaUsuaria)

            If dr.Read() Then
                Dim x As New DescontoFidelidadeAdministradoraAbastecimentoBO(BDados)

                With x
                    If Not dr("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = CType(dr("Cd_Abastecimento"), Integer)
                    Else
                        .CdAbastecimento = Nothing
                    End If
                    If Not dr("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = CType(dr("Cd_DescontoFidelidadeAdministradora"), Integer)
                    Else
                        .CdDescontoFidelidadeAdministradora = Nothing
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = CType(dr("Vl_DescontoPorUnidade"), Decimal)
                    Else
                        .VlDescontoPorUnidade = Nothing
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CType(dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With


                _obj = x

            End If

        Catch exErroBanco As Exception
            Throw exErroBanco
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        ' Returns Nothing when no row matched, so callers must test for it before use.
        Return _obj

    End Function

#End Region

End Class
