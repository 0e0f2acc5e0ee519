''' <summary>
''' Holds one TEF parameter record: a store description tied to a client and a TefHouse identifier.
''' It persists the record through a DAL that FabricaDeDados creates for each call. The client and
''' TefHouse identifiers act as the key: _consultar refuses to query when either is zero, and both
''' the existence check in _salvar and _excluir pass that pair to the DAL. The store and key setters
''' raise a dirty flag on a real change, which _consultar clears after loading. _alterar writes only
''' if a clone reloaded from the database differs in the store, client or TefHouse.
''' </summary>
Public Class ParametroTEFBO

#Region "Atributos"
    Private _conexao As System.Data.Common.DbConnection

    Private _dsLoja As String
    Private _idCliente As Integer
    Private _idTefHouse As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set by the DsLoja, IdCliente and IdTefHouse setters when the value changes; cleared only at
    ''' the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property DsLoja() As String
        Get
            Return _dsLoja
        End Get
        Set(value As String)
            If _dsLoja <> value Then
                _dsLoja = value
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

    Public Property IdTefHouse() As Integer
        Get
            Return _idTefHouse
        End Get
        Set(value As Integer)
            If _idTefHouse <> value Then
                _idTefHouse = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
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
    ''' Assigns the fields directly, so the dirty flag keeps its current value; NoEdicaoObjeto,
    ''' IcSincronizando and BDados are untouched.
    ''' </summary>
    Public Sub Limpar()
        _dsLoja = String.Empty
        _idCliente = 0
        _idTefHouse = 0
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
    ''' Loads by the client and TefHouse pair, passing an empty store argument, and copies the first
    ''' row into the properties with DBNull mapped to an empty string or zero. When no row is found,
    ''' the fields keep their values.
    ''' </summary>
    Friend Sub _consultar()
        ' The guard runs before any DAL is created, so a zero key raises a plain System.Exception
        ' with no database access. Example: IdCliente 7 with IdTefHouse 0 throws; 7 with 3 queries
        ' that pair.
        If Me.IdCliente = 0 OrElse Me.IdTefHouse = 0 Then
            Throw New System.Exception("Erro na consulta da ParametroTEF, não foi informado o código para pesquisa")
        End If

        Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()
        Dim dataReader As System.Data.Common.DbDataReader = Nothing

        Try

            dataReader = dal._consultar(BDados, Me.IdCliente, Me.IdTefHouse, "")

            If dataReader.Read() Then

                If (dataReader("DsLoja") IsNot DBNull.Value) Then
                    Me.DsLoja = dataReader("DsLoja")
                Else
                    Me.DsLoja = String.Empty
                End If
                If (dataReader("IdCliente") IsNot DBNull.Value) Then
                    Me.IdCliente = dataReader("IdCliente")
                Else
                    Me.IdCliente = 0
                End If
                If (dataReader("IdTefHouse") IsNot DBNull.Value) Then
                    Me.IdTefHouse = dataReader("IdTefHouse")
                Else
                    Me.IdTefHouse = 0
                End If
                If (dataReader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = dataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Cleared even when no row matched, since the setters above raise the flag while
            ' copying.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both success and exception; if the DAL call failed, dataReader
            ' is still Nothing and is skipped.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Explicit edInsert or edUpdate decides directly. Any other mode asks the DAL whether the
    ''' client and TefHouse pair exists: True leads to _alterar, False to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edInsert Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edUpdate Then
                Me._alterar()
            ElseIf FabricaDeDados.FabricarParametroTEFDAL()._existe(BDados, Me.IdCliente, Me.IdTefHouse) Then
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
            Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()

            Me._validar()

            Call dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()

            ' _registroFoiAlterado queries a clone with the same keys. An update with a zero
            ' client or TefHouse therefore passes _validar and then fails here with the exception
            ' raised by _consultar.
            If Me._registroFoiAlterado Then
                Call dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes the client and TefHouse pair to the DAL to identify the row to delete; no validation
    ''' or existence check runs first.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IParametroTEFDAL = FabricaDeDados.FabricarParametroTEFDAL()
            Call dal._excluir(BDados, Me.IdCliente, Me.IdTefHouse)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone is reloaded from the database and compared field by field. When no stored row
    ''' matches the keys, the clone keeps the copied values and the result is False, so no update is
    ''' written.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'retorna se o elemento foi alterado
        Dim objAntigo As ParametroTEFBO = Me._clonarObjeto()
        objAntigo._consultar()
        Return Not Me._objetoEIgual(objAntigo)
    End Function

    ''' <summary>
    ''' Copies the store and both keys, the three fields _objetoEIgual compares; the clone's
    ''' checksum and editing mode stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As ParametroTEFBO
        'clonando o objeto para comparar PK
        Dim objClone As ParametroTEFBO = New ParametroTEFBO(BDados)
        With objClone
            .DsLoja = Me.DsLoja
            .IdCliente = Me.IdCliente
            .IdTefHouse = Me.IdTefHouse
        End With
        Return objClone
    End Function

    ''' <summary>
    ''' Returns False at the first differing field among the store, client and TefHouse; the
    ''' checksum is not compared.
    ''' </summary>
    Friend Function _objetoEIgual(ParametroTEFBO As ParametroTEFBO) As Boolean
        Dim obj As ParametroTEFBO = ParametroTEFBO

        If obj.DsLoja <> Me.DsLoja Then Return False
        If obj.IdCliente <> Me.IdCliente Then Return False
        If obj.IdTefHouse <> Me.IdTefHouse Then Return False

        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorParametroTEF(ByRef dal As IParametroTEFDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Runs before every insert and update; it builds colecao and throws a single
    ''' ErroValidacaoException carrying it only when erro is True, with a message built from
    ''' IdTefHouse.
    ''' </summary>
    Private Sub _validar()
        'coleção de dados para informar que há erros
        Dim colecao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        If (erro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTefHouse.ToString), Nothing, colecao)
        End If
    End Sub

#End Region

End Class
