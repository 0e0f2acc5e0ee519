''' <summary>
''' Holds the EDI import settings for one card administrator and establishment of a client: the
''' layout, a path complement for the files, and display names. It persists them through a DAL that
''' FabricaDeDados creates for each call. The data setters raise a dirty flag only on a real change,
''' and _consultar reloads by administrator and establishment and then clears it. _salvar chooses
''' insert or update from NoEdicaoObjeto or from the DAL's existence check on those two keys, and
''' both paths run _validar first. _alterar writes only when a clone reloaded from the database
''' differs in the path complement, administrator, client or establishment. _obterPastaArquivos asks
''' the DAL for the files folder.
''' </summary>
Public Class ParametroEDIBO

#Region "Atributos"
    Private _conexao As System.Data.Common.DbConnection

    Private _idAdministradoraCartao As Integer
    Private _idCliente As Integer
    Private _noEstabelecimento As Integer
    Private _noLeiauteImportacaoEDI As Integer
    Private _dsLeiauteImportacaoEDI As String
    Private _dsComplementoCaminhoArquivosEDI As String
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Raised by every setter except NoCheckSum, NoEdicaoObjeto and IcSincronizando when the new
    ''' value differs from the stored one; cleared only at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property IdAdministradoraCartao() As Integer
        Get
            Return _idAdministradoraCartao
        End Get
        Set(value As Integer)
            If _idAdministradoraCartao <> value Then
                _idAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdCliente() As Integer
        Get
            Return _idCliente
        End Get
        Set(value As Integer)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEstabelecimento() As Integer
        Get
            Return _noEstabelecimento
        End Get
        Set(value As Integer)
            If _noEstabelecimento <> value Then
                _noEstabelecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLeiauteImportacaoEDI() As Integer
        Get
            Return _noLeiauteImportacaoEDI
        End Get
        Set(value As Integer)
            If _noLeiauteImportacaoEDI <> value Then
                _noLeiauteImportacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsLeiauteImportacaoEDI() As String
        Get
            Return _dsLeiauteImportacaoEDI
        End Get
        Set(value As String)
            ' Reading through the property returns the same field, so this behaves like the other
            ' setters. VB treats Nothing and "" as equal here, so assigning "" to an unset layout
            ' description does not raise the dirty flag.
            If Me.DsLeiauteImportacaoEDI <> value Then
                _dsLeiauteImportacaoEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsComplementoCaminhoArquivosEDI() As String
        Get
            Return _dsComplementoCaminhoArquivosEDI
        End Get
        Set(value As String)
            If _dsComplementoCaminhoArquivosEDI <> value Then
                _dsComplementoCaminhoArquivosEDI = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' The checksum is kept for the concurrency test in _validar and never raises the dirty
            ' flag.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Clears through the fields, not the setters, so the dirty flag is left as it was.
    ''' NoLeiauteImportacaoEDI and the two name properties are not reset.
    ''' </summary>
    Public Sub Limpar()
        _dsComplementoCaminhoArquivosEDI = String.Empty
        _idAdministradoraCartao = 0
        _idCliente = 0
        _noEstabelecimento = 0
        _dsLeiauteImportacaoEDI = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Amigáveis"
    ''' <summary>
    ''' Queries by the current administrator and establishment, passing 0 for the client argument,
    ''' and copies the first row into the properties with DBNull mapped to an empty string or zero.
    ''' NoLeiauteImportacaoEDI and the name properties are not read here. If no row comes back,
    ''' every field keeps its value.
    ''' </summary>
    Friend Sub _consultar()
        Dim DAL As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()
        Dim dataReader As System.Data.Common.DbDataReader = Nothing

        Try

            dataReader = DAL._consultar(BDados, Me.IdAdministradoraCartao, 0, Me.NoEstabelecimento)

            If dataReader.Read() Then

                If (dataReader("DsComplementoCaminhoArquivosEDI") IsNot DBNull.Value) Then
                    Me.DsComplementoCaminhoArquivosEDI = dataReader("DsComplementoCaminhoArquivosEDI")
                Else
                    Me.DsComplementoCaminhoArquivosEDI = String.Empty
                End If
                If (dataReader("IdAdministradoraCartao") IsNot DBNull.Value) Then
                    Me.IdAdministradoraCartao = dataReader("IdAdministradoraCartao")
                Else
                    Me.IdAdministradoraCartao = 0
                End If
                If (dataReader("IdCliente") IsNot DBNull.Value) Then
                    Me.IdCliente = dataReader("IdCliente")
                Else
                    Me.IdCliente = 0
                End If
                If (dataReader("NoEstabelecimento") IsNot DBNull.Value) Then
                    Me.NoEstabelecimento = dataReader("NoEstabelecimento")
                Else
                    Me.NoEstabelecimento = 0
                End If
                If (dataReader("DsLeiauteImportacaoEDI") IsNot DBNull.Value) Then
                    Me.DsLeiauteImportacaoEDI = dataReader("DsLeiauteImportacaoEDI")
                Else
                    Me.DsLeiauteImportacaoEDI = String.Empty
                End If
                If (dataReader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = dataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Runs even when no row was read, undoing the flag the setters above raised while
            ' copying.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on success and on failure; when DAL._consultar itself throws,
            ' dataReader is still Nothing and nothing is closed.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Example: NoEdicaoObjeto is neither edInsert nor edUpdate, with administrator 5 and
    ''' establishment 12. The DAL is asked whether that pair exists; True leads to _alterar, False
    ''' to _incluir. On this path _validar skips its checksum test, which applies only when the mode
    ''' is explicitly edUpdate.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edInsert Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edUpdate Then
                Me._alterar()
            ElseIf FabricaDeDados.FabricarParametroEDIDAL()._existe(BDados, Me.IdAdministradoraCartao, Me.NoEstabelecimento) Then
                Me._alterar()
            Else
                Me._incluir()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim DAL As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()

            ' Validation runs before the DAL call, so a zero administrator, establishment or
            ' client stops the insert with no database write.
            Me._validar()

            Call DAL._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim DAL As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()

            ' The update is skipped when the stored row matches the four fields _objetoEIgual
            ' compares. A save that changes only the layout fields or the names therefore produces
            ' no write.
            If Me._registroFoiAlterado Then
                Call DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim DAL As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()
            Call DAL._excluir(BDados)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reloads a clone from the database and compares it with this object. If _consultar finds no
    ''' row, the clone keeps the copied values, the comparison is equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'retorna se o elemento foi alterado
        Dim objAntigo As ParametroEDIBO = Me._clonarObjeto()
        objAntigo._consultar()
        Return Not Me._objetoEIgual(objAntigo)
    End Function

    ''' <summary>
    ''' Copies the path complement and the three identifiers, which are exactly the fields
    ''' _objetoEIgual checks; the layout, names and checksum stay unset on the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroEDIBO
        'clonando o objeto para comparar PK
        Dim objClone As ParametroEDIBO = New ParametroEDIBO(BDados)
        With objClone
            .DsComplementoCaminhoArquivosEDI = Me.DsComplementoCaminhoArquivosEDI
            .IdAdministradoraCartao = Me.IdAdministradoraCartao
            .IdCliente = Me.IdCliente
            .NoEstabelecimento = Me.NoEstabelecimento
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Returns False at the first of the four fields that differs, and ignores the layout, names
    ''' and checksum.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroEDIBO As ParametroEDIBO) As Boolean
        Dim obj As ParametroEDIBO = ParametroEDIBO

        If obj.DsComplementoCaminhoArquivosEDI <> Me.DsComplementoCaminhoArquivosEDI Then Return False
        If obj.IdAdministradoraCartao <> Me.IdAdministradoraCartao Then Return False
        If obj.IdCliente <> Me.IdCliente Then Return False
        If obj.NoEstabelecimento <> Me.NoEstabelecimento Then Return False

        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorParametroEDI(ByRef dal As IParametroEDIDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region
    ''' <summary>
    ''' Card administrator name. Apart from raising the dirty flag, its only use in this class is as
    ''' the lookup value in _obterPastaArquivos.
    ''' </summary>
    Private _nmAdministradoraCartao As String

    Public Property NmAdministradoraCartao() As String
        Get
            Return _nmAdministradoraCartao
        End Get
        Set(value As String)
            If _nmAdministradoraCartao <> value Then
                _nmAdministradoraCartao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Client name. It is set like the other data fields but is not read or compared by any method
    ''' in this class.
    ''' </summary>
    Private _nmCliente As String

    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(value As String)
            If _nmCliente <> value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Collects every problem before throwing, so the caller sees all failures at once. Example: an
    ''' insert with administrator 0 and client 0 yields two entries, for IdAdministradoraCartao and
    ''' IdCliente, and a message built from IdCliente, "Erro na validação da 0".
    ''' </summary>
    Private Sub _validar()
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()

        'coleção de dados para informar que há erros
        Dim colecao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        ' Concurrency check for explicit updates only. The DAL's current checksum must equal the
        ' NoCheckSum loaded by the last _consultar; otherwise the row is treated as outdated and
        ' the update is refused with a message asking for a fresh search.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edUpdate Then
            If dal._obterNoCheckSum(BDados) <> Me.NoCheckSum Then
                colecao.Add(New ExceptionValidacaoVO("IdAdministradoraCartao", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erro = True
            End If
        End If

        ' Zero counts as missing for each of the three identifiers, and these checks apply to
        ' inserts and updates alike.
        If Me.IdAdministradoraCartao = 0 Then
            colecao.Add(New ExceptionValidacaoVO("IdAdministradoraCartao", "Obrigatório"))
            erro = True
        End If

        If Me.NoEstabelecimento = 0 Then
            colecao.Add(New ExceptionValidacaoVO("NoEstabelecimento", "Obrigatório"))
            erro = True
        End If

        If Me.IdCliente = 0 Then
            colecao.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
            erro = True
        End If

        If (erro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdCliente.ToString), Nothing, colecao)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other data methods, this one is public, and it neither validates nor touches the
    ''' dirty flag. The folder lookup uses whatever NmAdministradoraCartao and NoEstabelecimento
    ''' hold at call time, including Nothing for a name never set.
    ''' </summary>
    Public Function _obterPastaArquivos() As String
        Dim dal As IParametroEDIDAL = FabricaDeDados.FabricarParametroEDIDAL()

        Return dal._obterPastaArquivos(BDados, Me.NmAdministradoraCartao, Me.NoEstabelecimento)
    End Function
End Class
