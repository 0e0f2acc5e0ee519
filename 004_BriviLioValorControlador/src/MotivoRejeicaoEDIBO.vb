''' <summary>
''' Holds one rejection-reason record (a description, an integer identifier and a checksum) and
''' moves it between memory and the database through a DAL that FabricaDeDados creates anew for each
''' call. The description and identifier setters raise a dirty flag only when the value really
''' changes, and _consultar reloads the fields from a reader and then clears that flag. _salvar
''' picks insert or update from NoEdicaoObjeto, falling back to the DAL's existence check. _alterar
''' writes only after _registroFoiAlterado has reloaded a clone from the database and found it
''' different. Every data call goes through the BancoDeDados in BDados, so it must be set by the
''' constructor or DefinirBDados before any of them run.
''' </summary>
Public Class MotivoRejeicaoEDIBO

#Region "Atributos"
    Private _conexao As System.Data.Common.DbConnection

    Private _dsMotivoRejeicao As String
    Private _idMotivoRejeicao As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Dirty flag: set to True by the DsMotivoRejeicao and IdMotivoRejeicao setters on a real
    ''' change, and cleared only at the end of _consultar; NoCheckSum, NoEdicaoObjeto and
    ''' IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property DsMotivoRejeicao() As String
        Get
            Return _dsMotivoRejeicao
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning "" to
            ' a description that was never set does not mark the object as changed.
            If _dsMotivoRejeicao <> value Then
                _dsMotivoRejeicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdMotivoRejeicao() As Integer
        Get
            Return _idMotivoRejeicao
        End Get
        Set(value As Integer)
            If _idMotivoRejeicao <> value Then
                _idMotivoRejeicao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the description and identifier, assigning the checksum never raises the dirty flag,
    ''' so loading a new checksum alone leaves FoiAtualizado unchanged.
    ''' </summary>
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
    ''' Writes the fields directly rather than through the setters, so clearing neither raises nor
    ''' resets the dirty flag; NoEdicaoObjeto, IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _dsMotivoRejeicao = String.Empty
        _idMotivoRejeicao = 0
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
    ''' Looks the record up by the current IdMotivoRejeicao and copies the first row into the
    ''' properties, turning DBNull into an empty string or zero. When the reader returns no row,
    ''' every field keeps its previous value.
    ''' </summary>
    Friend Sub _consultar()
        Dim DAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
        Dim dataReader As System.Data.Common.DbDataReader = Nothing

        Try

            dataReader = DAL._consultar(BDados, "", Me.IdMotivoRejeicao)

            If dataReader.Read() Then
                If (dataReader("DsMotivoRejeicao") IsNot DBNull.Value) Then
                    Me.DsMotivoRejeicao = dataReader("DsMotivoRejeicao")
                Else
                    Me.DsMotivoRejeicao = String.Empty
                End If
                If (dataReader("IdMotivoRejeicao") IsNot DBNull.Value) Then
                    Me.IdMotivoRejeicao = dataReader("IdMotivoRejeicao")
                Else
                    Me.IdMotivoRejeicao = 0
                End If
                If (dataReader("No_CheckSum") IsNot DBNull.Value) Then
                    Me.NoCheckSum = dataReader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Reached whether or not a row was found; the setters above raise the flag while
            ' copying, so it is cleared here and FoiAtualizado reports False until a later real
            ' change.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both the success and the exception path, and the check
            ' covers a failure inside DAL._consultar, which leaves dataReader as Nothing.
            If Not dataReader Is Nothing Then
                dataReader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An explicit edInsert or edUpdate wins. Any other editing mode asks the DAL whether the
    ''' record exists: True leads to _alterar, False to _incluir.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edInsert Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.edUpdate Then
                Me._alterar()
            ElseIf FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()._existe(BDados) Then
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
            Dim DAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()

            Me._validar()

            Call DAL._incluir(BDados, Me)

            ' Returns IdMotivoRejeicao as it stands after the DAL insert has received this object.
            Return Me.IdMotivoRejeicao
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar() As Object
        Try
            Me._validar()

            Dim DAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()

            ' The write is skipped when the stored row already matches the description and
            ' identifier, so an unchanged save costs one read and no update.
            If Me._registroFoiAlterado Then
                Call DAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim DAL As IMotivoRejeicaoEDIDAL = FabricaDeDados.FabricarMotivoRejeicaoEDIDAL()
            Call DAL._excluir(BDados)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Compares against the database rather than the dirty flag. The clone carries this object's
    ''' values, _consultar overwrites them with the stored row, and any difference means changed. If
    ''' no row is found, the clone keeps the copied values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        'retorna se o elemento foi alterado
        Dim objAntigo As MotivoRejeicaoEDIBO = Me._clonarObjeto()
        objAntigo._consultar()
        Return Not Me._objetoEIgual(objAntigo)
    End Function

    ''' <summary>
    ''' Copies only the two fields that _objetoEIgual compares; the clone's checksum and editing
    ''' mode stay at their defaults.
    ''' </summary>
    Friend Function _clonarObjeto() As MotivoRejeicaoEDIBO
        'clonando o objeto para comparar PK
        Dim objClone As MotivoRejeicaoEDIBO = New MotivoRejeicaoEDIBO(BDados)
        With objClone
            .DsMotivoRejeicao = Me.DsMotivoRejeicao
            .IdMotivoRejeicao = Me.IdMotivoRejeicao
        End With
        Return objClone
    End Function

    Friend Function _objetoEIgual(MotivoRejeicaoEDIBO As MotivoRejeicaoEDIBO) As Boolean
        Dim Obj As MotivoRejeicaoEDIBO = MotivoRejeicaoEDIBO

        If Obj.DsMotivoRejeicao <> Me.DsMotivoRejeicao Then Return False
        If Obj.IdMotivoRejeicao <> Me.IdMotivoRejeicao Then Return False

        Return True
    End Function
#End Region

#Region "Métodos Privados"
    Private Function _consultarIdentificadorMotivoRejeicaoEDI(ByRef dal As IMotivoRejeicaoEDIDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Runs before every insert and update; it gathers messages in colecao and throws one
    ''' ErroValidacaoException carrying them only when erro is True.
    ''' </summary>
    Private Sub _validar()
        'coleção de dados para informar que há erros
        Dim colecao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim erro As Boolean = False

        If (erro) Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdMotivoRejeicao.ToString), Nothing, colecao)
        End If
    End Sub
#End Region

End Class
