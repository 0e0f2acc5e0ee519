' Holds one task attachment record and saves it through a data access object from FabricaDeDados,
' passing along the BancoDeDados handle it was given. The data property setters raise a modified
' flag only when the value actually changes, and loading from the database clears that flag
' afterward. Saving chooses insert or update from NoEdicaoObjeto, and asks the DAL whether the id
' exists when the mode is neither. Insert takes a new id from the DAL when the id is zero. Update
' checks the stored checksum and writes only when a freshly loaded copy differs in the compared
' fields.
Imports BriviLio.Valor.Comum

Public Class AnexoTarefaBO

    Private _conexao As Common.DbConnection

    '''<summary>
    '''Campo que armazena o arquivo anexado
    '''</summary>
    Private _byArquivo As String


    '''<summary>
    '''Campo que armazena a data e a hora que o arquivo foi anexado
    '''</summary>
    Private _hrAnexoTarefa As DateTime


    '''<summary>
    '''Campo que identifica o anexo no sistema servidor
    '''</summary>
    Private _idAnexoTarefa As Integer


    '''<summary>
    '''Campo que referencia a tarefa na qual será anexado o arquivo
    '''</summary>
    Private _idTarefa As Integer


    '''<summary>
    '''Campo que informa o nome do arquivo a ser anexado
    '''</summary>
    Private _nmArquivo As String


    '''<summary>
    '''Campo que informa o nome da máquina que está anexando o arquivo
    '''</summary>
    Private _nmCliente As String


    '''<summary>
    '''Campo de CheckSum que incrementa automaticamente caso o registro seja editado, para controle de concorrencia
    '''</summary>
    Private _noCheckSum As Integer


    ''' <summary>
    ''' Edit mode read by _salvar and _validar. Incluindo forces an insert and skips the checksum
    ''' check, Editando forces an update, and any other value makes the DAL decide.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao


    Private _icSincronizando As Boolean


    Private _BDados As BancoDeDados


    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False, so a new object starts unmodified until a data
    ''' setter sees a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    ''' <summary>
    ''' Friend constructor, so callers outside the assembly cannot create instances. The handle
    ''' given here is passed to every DAL call and to clones.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property ByArquivo() As String
        Get
            Return _byArquivo
        End Get
        Set(ByVal value As String)
            ' Assigning a value equal to the current one leaves the modified flag unchanged. The
            ' other data setters below follow the same pattern.
            If _byArquivo <> value Then
                _byArquivo = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrAnexoTarefa() As DateTime
        Get
            Return _hrAnexoTarefa
        End Get
        Set(ByVal value As DateTime)
            If _hrAnexoTarefa <> value Then
                _hrAnexoTarefa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdAnexoTarefa() As Integer
        Get
            Return _idAnexoTarefa
        End Get
        Set(ByVal value As Integer)
            If _idAnexoTarefa <> value Then
                _idAnexoTarefa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdTarefa() As Integer
        Get
            Return _idTarefa
        End Get
        Set(ByVal value As Integer)
            If _idTarefa <> value Then
                _idTarefa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmArquivo() As String
        Get
            Return _nmArquivo
        End Get
        Set(ByVal value As String)
            If _nmArquivo <> value Then
                _nmArquivo = value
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

    ''' <summary>
    ''' NoCheckSum and the properties after it assign without touching the modified flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property


    Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Enumerador.TipoEdicao)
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

    ''' <summary>
    ''' Resets the data fields to empty, zero or the default date. The modified flag, edit mode,
    ''' sync flag and database handle are left as they are.
    ''' </summary>
    Public Sub Limpar()
        _byArquivo = String.Empty
        ' Nothing for a DateTime is its default, DateTime.MinValue.
        _hrAnexoTarefa = Nothing
        _idAnexoTarefa = 0
        _idTarefa = 0
        _nmArquivo = String.Empty
        _nmCliente = String.Empty


        _noCheckSum = 0

    End Sub

    ''' <summary>
    ''' Reports whether any data setter changed a value since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads the row matching IdAnexoTarefa into this object through the property setters, and
    ''' closes the reader even if reading fails.
    ''' </summary>
    Friend Sub _consultar()
        ' An Integer compared with Nothing tests for zero, so an id of 0 is refused before any
        ' query runs.
        If Me.IdAnexoTarefa = Nothing Then Throw New Exception("Erro na consulta da AnexoTarefa, não foi informado o código para pesquisa")
        Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL

        Dim DR As Common.DbDataReader = Nothing

        Try
            DR = AnexoTarefaDAL._consultar(BDados, Me.IdAnexoTarefa, Nothing, Nothing, 0)


            ' If no row is found, the fields keep their current values, but the modified flag
            ' below is still cleared.
            If DR.Read Then
                If DR("ByArquivo") IsNot DBNull.Value Then Me.ByArquivo = CType(DR("ByArquivo"), String) Else Me.ByArquivo = String.Empty
                ' A null database date becomes DateTime.MinValue, and null ids become 0.
                If DR("HrAnexoTarefa") IsNot DBNull.Value Then Me.HrAnexoTarefa = CType(DR("HrAnexoTarefa"), DateTime) Else Me.HrAnexoTarefa = Nothing
                If DR("IdAnexoTarefa") IsNot DBNull.Value Then Me.IdAnexoTarefa = CType(DR("IdAnexoTarefa"), Integer) Else Me.IdAnexoTarefa = Nothing
                If DR("IdTarefa") IsNot DBNull.Value Then Me.IdTarefa = CType(DR("IdTarefa"), Integer) Else Me.IdTarefa = Nothing
                If DR("NmArquivo") IsNot DBNull.Value Then Me.NmArquivo = CType(DR("NmArquivo"), String) Else Me.NmArquivo = String.Empty
                If DR("NmCliente") IsNot DBNull.Value Then Me.NmCliente = CType(DR("NmCliente"), String) Else Me.NmCliente = String.Empty
                If DR("No_CheckSum") IsNot DBNull.Value Then Me.NoCheckSum = CType(DR("No_CheckSum"), Integer) Else Me.NoCheckSum = 0
            End If

            ' The setters above set the flag whenever a loaded value differs. Clearing it after
            ' they run leaves a just-loaded object marked unmodified.
            Me._icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Example: with the mode set to neither Incluindo nor Editando and IdAnexoTarefa = 7, an
    ''' existing row 7 leads to _alterar, and no such row leads to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try


            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then
                Me._alterar()
            Else
                Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL
                If AnexoTarefaDAL._existe(BDados, IdAnexoTarefa) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Returns the id used for the insert, including one just taken from the DAL.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try
            Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL
            ' The id is taken before _validar so that the required-id check passes for new
            ' records.
            If IdAnexoTarefa = 0 Then IdAnexoTarefa = _consultarIdentificadorAnexoTarefa(AnexoTarefaDAL)

            Me._validar()
            AnexoTarefaDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return IdAnexoTarefa

    End Function

    ''' <summary>
    ''' Validation comes first, so a checksum mismatch throws before the database is read for
    ''' comparison.
    ''' </summary>
    Friend Function _alterar()
        Try
            Me._validar()
            Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL

            ' When the stored row matches this object in the compared fields, no update is sent.
            If Me._registroFoiAlterado Then
                AnexoTarefaDAL._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Friend Sub _excluir()
        Try
            Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL
            AnexoTarefaDAL._excluir(BDados, Me.IdAnexoTarefa)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Compares this object with the row currently stored under the same id, using a copy so that
    ''' this object's own values are not overwritten.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objBO As AnexoTarefaBO = Me._clonarObjeto
        ' Loading replaces the copied values with the database values. The copy only supplies the
        ' id and the handle.
        objBO._consultar()
        Return Not Me._objetoEIgual(objBO)
    End Function

    ''' <summary>
    ''' Copies the file content, time, both ids and file name. NmCliente, NoCheckSum, edit mode and
    ''' the sync flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As AnexoTarefaBO
        Dim AnexoTarefaBO As AnexoTarefaBO = New AnexoTarefaBO(BDados)

        With AnexoTarefaBO
            .ByArquivo = Me.ByArquivo
            .HrAnexoTarefa = Me.HrAnexoTarefa
            .IdAnexoTarefa = Me.IdAnexoTarefa
            .IdTarefa = Me.IdTarefa
            .NmArquivo = Me.NmArquivo
        End With
        Return AnexoTarefaBO
    End Function

    ''' <summary>
    ''' Because only these five fields are compared, a change in NmCliente alone counts as equal. In
    ''' Visual Basic, String &lt;&gt; treats Nothing and an empty string as equal.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AnexoTarefaBO As AnexoTarefaBO) As Boolean

        With AnexoTarefaBO
            If .ByArquivo <> Me.ByArquivo Then Return False
            If .HrAnexoTarefa <> Me.HrAnexoTarefa Then Return False
            If .IdAnexoTarefa <> Me.IdAnexoTarefa Then Return False
            If .IdTarefa <> Me.IdTarefa Then Return False
            If .NmArquivo <> Me.NmArquivo Then Return False
        End With
        Return True
    End Function

#Region "Métodos privados auxiliares"

    ''' <summary>
    ''' Delegates to the DAL to get the identifier for a new attachment, within the given database
    ''' handle.
    ''' </summary>
    Private Function _consultarIdentificadorAnexoTarefa(ByRef dal As IAnexoTarefaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function


    ''' <summary>
    ''' Collects every failure into a list and then throws once, so the caller sees the checksum and
    ''' missing-id errors together.
    ''' </summary>
    Private Sub _validar()
        Dim AnexoTarefaDAL As IAnexoTarefaDAL = FabricaDeDados.FabricarAnexoTarefaDAL
        Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim haErro As Boolean = False


        'testar a concorrência
        If NoEdicaoObjeto = Enumerador.TipoEdicao.Editando Then

            ' The checksum stored under this id must still equal the value loaded with this
            ' object. Example: loaded 3 and stored 4 means another edit happened in between, and
            ' the change is rejected.
            If Not AnexoTarefaDAL._obterNoCheckSum(Me.BDados, Me.IdAnexoTarefa) = NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO("IdAnexoTarefa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                haErro = True
            End If
        End If

        'validar chave primária surrogate
        If IdAnexoTarefa = Nothing Then
            ' Zero counts as missing; _incluir takes the next id before validating.
            erros.Add(New ExceptionValidacaoVO("IdAnexoTarefa", "Obrigatório"))
            haErro = True
        End If
        ' The exception message uses the id, which is 0 when the id was missing.
        If haErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdAnexoTarefa.ToString()), Nothing, erros)
        End If
    End Sub


#End Region
End Class
