''' <summary>
''' Holds one client record in memory, tracks whether any tracked property changed since the last
''' load, and routes saving through a data-access object built by FabricaDeDados. _consultar fills
''' the properties from the database and then clears the change flag. _salvar picks between insert
''' and update, using NoEdicaoObjeto or, when that names neither, asking the data layer whether
''' IdCliente exists. Updates run validation first, including a checksum comparison that rejects
''' stale edits. An update is written only when a fresh copy read from the database differs in the
''' compared fields. Every step depends on BDados being set, through the constructor or
''' DefinirBDados, before any database call.
''' </summary>
Public Class ClienteBO

#Region "Atributos Privados"
    Private _conexao As Data.Common.DbConnection
    Private _cdCnpjOucCpf As String
    Private _dsEmailBackupNuvem As String
    Private _dsIPServidorHospedado As String
    Private _dsTelefone As String
    Private _idCliente As Int32
    Private _nmApelido As String
    Private _nmCliente As String
    Private _noPortaHospedado As Int32
    Private _noInterface As Int32
    Private _noSituacao As Int32
    Private _dsSituacao As String
    Private _dsInterface As String
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the save path in _salvar, and enables the checksum check in _validar when it is
    ''' Alterar; setting it does not mark the object as changed.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Set by every change-tracking setter and cleared only at the end of _consultar, so a freshly
    ''' loaded object reports False until a property receives a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#Region "Propriedades Publicas"
    Public Property CdCnpjOucCpf() As String
        Get
            Return _cdCnpjOucCpf
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so setting "" over a
            ' Nothing field, or the reverse, does not mark the object as changed.
            If _cdCnpjOucCpf <> value Then
                _cdCnpjOucCpf = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsEmailBackupNuvem() As String
        Get
            Return _dsEmailBackupNuvem
        End Get
        Set(ByVal value As String)
            If _dsEmailBackupNuvem <> value Then
                _dsEmailBackupNuvem = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsIPServidorHospedado() As String
        Get
            Return _dsIPServidorHospedado
        End Get
        Set(ByVal value As String)
            If _dsIPServidorHospedado <> value Then
                _dsIPServidorHospedado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsTelefone() As String
        Get
            Return _dsTelefone
        End Get
        Set(ByVal value As String)
            If _dsTelefone <> value Then
                _dsTelefone = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property IdCliente() As Int32
        Get
            Return _idCliente
        End Get
        Set(ByVal value As Int32)
            If _idCliente <> value Then
                _idCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmApelido() As String
        Get
            Return _nmApelido
        End Get
        Set(ByVal value As String)
            If _nmApelido <> value Then
                _nmApelido = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If _nmCliente <> value Then
                _nmCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoPortaHospedado() As Int32
        Get
            Return _noPortaHospedado
        End Get
        Set(ByVal value As Int32)
            If _noPortaHospedado <> value Then
                _noPortaHospedado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoInterface() As Int32
        Get
            Return _noInterface
        End Get
        Set(ByVal value As Int32)
            ' Like the other setters, this one sets _icFoiAtualizado when the value changes, so
            ' changing only the interface makes FoiAtualizado return True.
            If _noInterface <> value Then
                _noInterface = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoSituacao() As Int32
        Get
            Return _noSituacao
        End Get
        Set(ByVal value As Int32)
            If _noSituacao <> value Then
                _noSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsSituacao() As String
        Get
            Return _dsSituacao
        End Get
        Set(ByVal value As String)
            If _dsSituacao <> value Then
                _dsSituacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsInterface() As String
        Get
            Return _dsInterface
        End Get
        Set(ByVal value As String)
            If _dsInterface <> value Then
                _dsInterface = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter does not touch _icFoiAtualizado; the value is only
    ''' compared against the database in _validar.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property
    Public Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
        Set(ByVal value As BancoDeDados)
            _BDados = value
        End Set
    End Property
#End Region
#Region "Metodos Publicos"
    ''' <summary>
    ''' Fields go back to empty strings or zero (Nothing assigned to an Int32 is 0). _noInterface,
    ''' the edit mode, the sync flag, the database handle and the change flag keep their current
    ''' values.
    ''' </summary>
    Public Sub Limpar()
        _cdCnpjOucCpf = String.Empty
        _dsEmailBackupNuvem = String.Empty
        _dsIPServidorHospedado = String.Empty
        _dsTelefone = String.Empty
        _idCliente = Nothing
        _nmApelido = String.Empty
        _nmCliente = String.Empty
        _noPortaHospedado = Nothing
        _noSituacao = Nothing
        _dsSituacao = String.Empty
        _dsInterface = String.Empty
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Reports whether any change-tracking setter received a different value since the last
    ''' _consultar, or since construction if _consultar was never called.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
#Region "Consultar"
    ''' <summary>
    ''' Obtem um registro na base de dados
    ''' </summary>
    Friend Sub _consultar()
        ' The lookup key must already be set; zero is treated as not informed and raises an error
        ' before any database access.
        If IdCliente = 0 Then
            Throw New Exception("Erro na consulta da Cliente, não foi informado o código para pesquisa")
        End If
        Dim dal As IClienteDAL = FabricaDeDados.FabricarClienteDAL()
        Dim dr As Data.Common.DbDataReader = Nothing
        Try
            ' Only the identifier is used as a filter; the reader's columns are read by name
            ' below, so the query must return all of them, including No_CheckSum.
            dr = dal._consultar(BDados, IdCliente, "", "", "", -1)
            ' Only the first row is read; if none comes back, the properties keep their prior
            ' values, yet the change flag is still cleared below.
            If dr.Read Then
                If dr("CdCnpjOucCpf") IsNot DBNull.Value Then
                    ' Assignment goes through the property setters and relies on implicit
                    ' conversion of the column value to the property type; each setter may raise
                    ' the change flag, which is reset after loading.
                    CdCnpjOucCpf = dr.Item("CdCnpjOucCpf")
                Else
                    CdCnpjOucCpf = String.Empty
                End If
                If dr("DsEmailBackupNuvem") IsNot DBNull.Value Then
                    DsEmailBackupNuvem = dr.Item("DsEmailBackupNuvem")
                Else
                    DsEmailBackupNuvem = String.Empty
                End If
                If dr("DsIPServidorHospedado") IsNot DBNull.Value Then
                    DsIPServidorHospedado = dr.Item("DsIPServidorHospedado")
                Else
                    DsIPServidorHospedado = String.Empty
                End If
                If dr("DsTelefone") IsNot DBNull.Value Then
                    DsTelefone = dr.Item("DsTelefone")
                Else
                    DsTelefone = String.Empty
                End If
                ' IdCliente is overwritten with the stored value, so the in-memory key matches the
                ' row that was read.
                If dr("IdCliente") IsNot DBNull.Value Then
                    IdCliente = dr.Item("IdCliente")
                Else
                    IdCliente = 0
                End If
                If dr("NmApelido") IsNot DBNull.Value Then
                    NmApelido = dr.Item("NmApelido")
                Else
                    NmApelido = String.Empty
                End If
                If dr("NmCliente") IsNot DBNull.Value Then
                    NmCliente = dr.Item("NmCliente")
                Else
                    NmCliente = String.Empty
                End If
                If dr("NoPortaHospedado") IsNot DBNull.Value Then
                    NoPortaHospedado = dr.Item("NoPortaHospedado")
                Else
                    NoPortaHospedado = 0
                End If
                If dr("NoSituacao") IsNot DBNull.Value Then
                    NoSituacao = dr.Item("NoSituacao")
                Else
                    NoSituacao = 0
                End If
                If dr("DsSituacao") IsNot DBNull.Value Then
                    DsSituacao = dr.Item("DsSituacao")
                Else
                    DsSituacao = String.Empty
                End If
                If dr("NoInterface") IsNot DBNull.Value Then
                    NoInterface = dr.Item("NoInterface")
                Else
                    NoInterface = 0
                End If
                If dr("DsInterface") IsNot DBNull.Value Then
                    DsInterface = dr.Item("DsInterface")
                Else
                    ' A null DsInterface is loaded as String.Empty, like the other text
                    ' columns.
                    DsInterface = String.Empty
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr.Item("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If

            ' Loading through the setters raised the flag, so it is reset here to make
            ' FoiAtualizado mean changed after loading.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether loading succeeds or throws, so the connection is not
            ' held by an open reader.
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try


    End Sub

#End Region
#Region "Salvar"
    ''' <summary>
    ''' Edit mode decides the path: Incluir inserts and Alterar updates. Any other mode asks the
    ''' data layer whether IdCliente exists, updating if it does and inserting if not. On that last
    ''' path NoEdicaoObjeto is not Alterar, so _validar skips the checksum check.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' A fresh data-access object is built on each call; this one is used only for the
                ' existence check.
                Dim dal = FabricaDeDados.FabricarClienteDAL()
                If dal._existe(BDados, IdCliente) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Incluir"
    ''' <summary>
    ''' Returns the identifier the row was inserted with, which may have just been obtained from the
    ''' data layer.
    ''' </summary>
    Friend Function _incluir() As Int32

        Try
            Dim dal = FabricaDeDados.FabricarClienteDAL()


            ' A zero identifier is replaced by one from the data layer before validation, so the
            ' required IdCliente rule in _validar fails only if that lookup also yields 0.
            If IdCliente = 0 Then
                IdCliente = _consultarIdentificadorCliente(dal)
            End If
            ' Validation runs after the identifier is assigned and before the insert; any error
            ' list is thrown as one ErroValidacaoException, and nothing is written.
            _validar()
            dal._incluir(BDados, Me)
            Return IdCliente
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Alterar"
    ''' <summary>
    ''' Validation comes first, so a stale checksum or a missing required field stops the update
    ''' even if no compared field differs from the database.
    ''' </summary>
    Friend Function _alterar()
        Try

            _validar()
            Dim dal = FabricaDeDados.FabricarClienteDAL()
            ' This re-reads the row through a clone and writes only when a compared field differs.
            ' A change limited to DsSituacao or DsInterface is not among the compared fields and
            ' so is not written.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region
#Region "Excluir"
    ''' <summary>
    ''' Deletes by IdCliente alone, with no validation or checksum check.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal = FabricaDeDados.FabricarClienteDAL()
            dal._excluir(BDados, IdCliente)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
#Region "Atualizacao do Objeto"
    ''' <summary>
    ''' Builds a clone so that reloading from the database does not overwrite this object's pending
    ''' values. Compares the stored values against the in-memory ones, returning True when any
    ''' compared field differs.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim clienteOriginal As ClienteBO = Me._clonarObjeto()
        ' If the database returns no row, the clone keeps the values copied from this object, the
        ' comparison finds them equal, and the result is False.
        clienteOriginal._consultar()

        Return Not Me._objetoEIgual(clienteOriginal)
    End Function
    ''' <summary>
    ''' Copies the same ten fields that _objetoEIgual compares and shares this object's database
    ''' handle. NoCheckSum, NoEdicaoObjeto, DsSituacao and DsInterface are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As ClienteBO
        Dim clienteBO As New ClienteBO(Me.BDados)
        With clienteBO

            .CdCnpjOucCpf = CdCnpjOucCpf
            .DsEmailBackupNuvem = DsEmailBackupNuvem
            .DsIPServidorHospedado = DsIPServidorHospedado
            .DsTelefone = DsTelefone
            .IdCliente = IdCliente
            .NmApelido = NmApelido
            .NmCliente = NmCliente
            .NoPortaHospedado = NoPortaHospedado
            .NoSituacao = NoSituacao
            .NoInterface = NoInterface


        End With
        Return clienteBO
    End Function
    ''' <summary>
    ''' Checks the ten copied fields in order and returns False at the first mismatch. For example,
    ''' equal fields except NoPortaHospedado 8080 versus 8081 give False, and all ten matching gives
    ''' True.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ClienteBO As ClienteBO) As Boolean
        With ClienteBO
            If .CdCnpjOucCpf <> CdCnpjOucCpf Then
                Return False
            ElseIf .DsEmailBackupNuvem <> DsEmailBackupNuvem Then
                Return False
            ElseIf .DsIPServidorHospedado <> DsIPServidorHospedado Then
                Return False
            ElseIf .DsTelefone <> DsTelefone Then
                Return False
            ElseIf .IdCliente <> IdCliente Then
                Return False
            ElseIf .NmApelido <> NmApelido Then
                Return False
            ElseIf .NmCliente <> NmCliente Then
                Return False
            ElseIf .NoPortaHospedado <> NoPortaHospedado Then
                Return False
            ElseIf .NoSituacao <> NoSituacao Then
                Return False
            ElseIf .NoInterface <> NoInterface Then
                Return False
            End If
        End With
        Return True
    End Function
#End Region
#Region "Metodos Privados"
    ''' <summary>
    ''' The identifier comes straight from the data layer's lookup on the current database handle.
    ''' </summary>
    Private Function _consultarIdentificadorCliente(ByRef dal As IClienteDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

#End Region
#Region "Validacao"
    ''' <summary>
    ''' Collects every failing rule into one list and then throws a single ErroValidacaoException,
    ''' so callers see all field errors at once rather than only the first.
    ''' </summary>
    Private Sub _validar()

        Dim dal = FabricaDeDados.FabricarClienteDAL()
        Dim Erro As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim icErro As Boolean = False
        Dim nuCheckSumAtual As Integer
        ' Optimistic concurrency check, done only in Alterar mode: the checksum stored now must
        ' equal the one loaded by _consultar. A mismatch means the row changed since it was read.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            nuCheckSumAtual = dal._obterNoCheckSum(BDados, IdCliente)
            If nuCheckSumAtual <> Me.NoCheckSum Then
                Erro.Add(New ExceptionValidacaoVO("IdCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If IdCliente = 0 Then
            Erro.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
            icErro = True
        End If
        ' Because VB string comparison treats Nothing as empty, a name that was never set also
        ' fails as required.
        If NmCliente = String.Empty Then
            Erro.Add(New ExceptionValidacaoVO("NmCliente", "Obrigatório"))
            icErro = True
        End If
        If NoInterface = 0 Then
            Erro.Add(New ExceptionValidacaoVO("ClienteBDNoInterface", "Obrigatório"))
            icErro = True
        End If
        ' The empty check also catches Nothing, which keeps the Length calls below from running on
        ' a null string.
        If CdCnpjOucCpf = String.Empty Then
            Erro.Add(New ExceptionValidacaoVO("CdCnpjOucCpf", "Obrigatório"))
            icErro = True
        Else
            ' Routing by length: under 14 characters is rejected outright, exactly 14 goes to the
            ' CPF validator, and anything longer goes to the CNPJ validator. For example, a
            ' 13-character value fails without calling either validator, and an 18-character value
            ' is checked as a CNPJ.
            If CdCnpjOucCpf.Length < 14 Then
                Erro.Add(New ExceptionValidacaoVO("CdCnpjOucCpf", "CPF ou CNPJ está inválido"))
                icErro = True
            Else
                If CdCnpjOucCpf.Length = 14 Then
                    If Not Comum.Validador.CPF.Validar(CdCnpjOucCpf) Then
                        Erro.Add(New ExceptionValidacaoVO("CdCnpjOucCpf", "Inválido"))
                        icErro = True
                    End If
                Else
                    If Not Comum.Validador.CNPJ.Validar(CdCnpjOucCpf) Then
                        Erro.Add(New ExceptionValidacaoVO("CdCnpjOucCpf", "Inválido"))
                        icErro = True
                    End If
                End If
            End If
        End If
        ' The exception message includes IdCliente, which in _incluir has already been assigned by
        ' the time validation runs.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IdCliente.ToString), Nothing, Erro)
        End If
    End Sub
#End Region
End Class
