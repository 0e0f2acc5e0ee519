' Holds one error-log record (text, time, client and module ids and names, a checksum) and moves
' it to and from storage through the ILogErrosDAL made by FabricaDeDados, using the BancoDeDados
' it is given. Data setters raise a changed flag, and _consultar clears it after loading a row.
' _salvar picks insert or update from NoEdicaoObjeto, or from a DAL existence check when neither
' is set. Both paths run _validar first. Update also re-reads the stored row through a clone and
' skips the write when the compared fields match.
Imports System.Data.Common

Public Class LogErrosBO
    Private _conexao As DbConnection
    Private _dsErro As String
    Private _hrLogErro As DateTime
    Private _idCliente As Int32
    Private _idLogErros As Int32
    Private _idModuloSistema As Int32
    Private _nmCliente As String
    Private _nmModuloSistema As String
    ''' <summary>
    ''' Checksum read with the row; in Alteracao mode _validar compares it with the stored one to
    ''' refuse an update built on a stale read.
    ''' </summary>
    Private _noCheckSum As Int32
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Nothing converts to False for a Boolean, so a new object reports no change until a data
    ''' setter stores a different value.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    
    Public Property DsErro() As String
        Get
            Return _dsErro
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so replacing one with
            ' the other neither stores the value nor raises the flag; each data property below
            ' uses the same guard.
            If _dsErro = value Then Exit Property
            _dsErro = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property HrLogErro() As DateTime
        Get
            Return _hrLogErro
        End Get
        Set(ByVal value As DateTime)
            If _hrLogErro = value Then Exit Property
            _hrLogErro = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IdCliente() As Int32
        Get
            Return _idCliente
        End Get
        Set(ByVal value As Int32)
            If _idCliente = value Then Exit Property
            _idCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IdLogErros() As Int32
        Get
            Return _idLogErros
        End Get
        Set(ByVal value As Int32)
            If _idLogErros = value Then Exit Property
            _idLogErros = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property IdModuloSistema() As Int32
        Get
            Return _idModuloSistema
        End Get
        Set(ByVal value As Int32)
            If _idModuloSistema = value Then Exit Property
            _idModuloSistema = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmCliente() As String
        Get
            Return _nmCliente
        End Get
        Set(ByVal value As String)
            If _nmCliente = value Then Exit Property
            _nmCliente = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property NmModuloSistema() As String
        Get
            Return _nmModuloSistema
        End Get
        Set(ByVal value As String)
            If _nmModuloSistema = value Then Exit Property
            _nmModuloSistema = value
            _icFoiAtualizado = True
        End Set
    End Property


    ''' <summary>
    ''' Unlike the data properties, this setter and the three after it do not raise the changed
    ''' flag.
    ''' </summary>
    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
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
    ''' Writes the fields directly and skips the setters, so the changed flag, NoEdicaoObjeto,
    ''' IcSincronizando and BDados keep their values.
    ''' </summary>
    Public Sub Limpar()
        _dsErro = String.Empty
        _hrLogErro = DateTime.MinValue
        _idCliente = 0
        _idLogErros = 0
        _idModuloSistema = 0
        _nmCliente = String.Empty
        _nmModuloSistema = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()


        ' IdLogErros is the only search key passed; the other DAL arguments are given as zero or
        ' empty.
        If Me.IdLogErros = 0 Then
            Throw New Exception("Erro na consulta da LogErros, não foi informado o código para pesquisa")
        End If

        Dim dal As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim drLogErrosa As DbDataReader = Nothing
        Try

            drLogErrosa = dal._consultar(Me.BDados, Me.IdLogErros, 0, 0, String.Empty)

            ' Only the first row is read. If none comes back, the fields keep their values, yet
            ' the flag is still cleared below.
            If drLogErrosa.Read Then
                ' Each null column becomes its type's empty value: String.Empty, DateTime.MinValue
                ' or 0.
                If drLogErrosa.Item("DsErro") IsNot DBNull.Value Then
                    Me.DsErro = CStr(drLogErrosa.Item("DsErro"))
                Else
                    Me.DsErro = String.Empty
                End If
                If drLogErrosa.Item("HrLogErro") IsNot DBNull.Value Then
                    Me.HrLogErro = CDate(drLogErrosa.Item("HrLogErro"))
                Else
                    Me.HrLogErro = DateTime.MinValue
                End If
                If drLogErrosa.Item("IdCliente") IsNot DBNull.Value Then
                    Me.IdCliente = CInt(drLogErrosa.Item("IdCliente"))
                Else
                    Me.IdCliente = 0
                End If
                If drLogErrosa.Item("IdLogErros") IsNot DBNull.Value Then
                    Me.IdLogErros = CInt(drLogErrosa.Item("IdLogErros"))
                Else
                    Me.IdLogErros = 0
                End If
                If drLogErrosa.Item("IdModuloSistema") IsNot DBNull.Value Then
                    Me.IdModuloSistema = CInt(drLogErrosa.Item("IdModuloSistema"))
                Else
                    Me.IdModuloSistema = 0
                End If
                If drLogErrosa.Item("NmCliente") IsNot DBNull.Value Then
                    Me.NmCliente = CStr(drLogErrosa.Item("NmCliente"))
                Else
                    Me.NmCliente = String.Empty
                End If
                If drLogErrosa.Item("NmModuloSistema") IsNot DBNull.Value Then
                    Me.NmModuloSistema = CStr(drLogErrosa.Item("NmModuloSistema"))
                Else
                    Me.NmModuloSistema = String.Empty
                End If
                If drLogErrosa.Item("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = CInt(drLogErrosa.Item("No_CheckSum"))
                Else
                    Me.NoCheckSum = 0
                End If
            End If

            ' Loading goes through the setters, which raise the flag, so it is cleared here to
            ' make a freshly loaded object report unchanged.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader both after a successful read and after an error.
            If drLogErrosa IsNot Nothing Then drLogErrosa.Close()
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            ' With neither Inclusao nor Alteracao set, the DAL existence check on IdLogErros
            ' decides the path. _validar then skips the checksum test, which runs only in
            ' Alteracao mode.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                If FabricaDeDados.FabricarLogErrosDAL._existe(Me.BDados, Me.IdLogErros) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Int32
        Try

            Dim dal As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
            ' Validation requires a non-zero IdLogErros: a zero one takes the next from the DAL.
            If Me.IdLogErros = 0 Then Me.IdLogErros = Me._consultarIdentificadorLogErros(dal)
            Me._validar()

            ' The insert happens only after validation passes. The value returned is IdLogErros,
            ' which is the one taken from the DAL when it was zero.
            dal._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
        Return Me.IdLogErros
    End Function

    Friend Function _alterar()
        Try

            ' Validation runs before the comparison, so a stale checksum or a missing required
            ' field throws even when nothing differs from the stored row.
            Me._validar()

            Dim dal As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL

            ' When the stored row matches on the compared fields, no update is sent.
            If Me._registroFoiAlterado = False Then
                Exit Function
            End If

            dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try

            Dim dal As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
            dal._excluir(Me.BDados, Me.IdLogErros)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim objetoAntigo As LogErrosBO
        ' The clone copies the key and the compared fields, then _consultar overwrites them with
        ' the stored row. If no row exists, the clone keeps the copied values, the objects compare
        ' equal and nothing is written. A zero IdLogErros makes _consultar throw.
        objetoAntigo = Me._clonarObjeto()
        objetoAntigo._consultar()
        Return Not Me._objetoEIgual(objetoAntigo)
    End Function

    Friend Function _clonarObjeto() As LogErrosBO
        Dim objetoClone As LogErrosBO
        objetoClone = New LogErrosBO(Me.BDados)
        With objetoClone
            .DsErro = Me.DsErro
            .HrLogErro = Me.HrLogErro
            .IdCliente = Me.IdCliente
            .IdLogErros = Me.IdLogErros
            .IdModuloSistema = Me.IdModuloSistema
        End With
        Return objetoClone
    End Function

    ''' <summary>
    ''' Only DsErro, HrLogErro, IdCliente, IdLogErros and IdModuloSistema are compared, so a change
    ''' only to NmCliente or NmModuloSistema counts as no change. Example: DsErro "a" against a
    ''' stored "b" returns False, and _alterar writes.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogErrosBO As LogErrosBO) As Boolean
        With LogErrosBO
            If .DsErro <> Me.DsErro Then
                Return False
            ElseIf .HrLogErro <> Me.HrLogErro Then
                Return False
            ElseIf .IdCliente <> Me.IdCliente Then
                Return False
            ElseIf .IdLogErros <> Me.IdLogErros Then
                Return False
            ElseIf .IdModuloSistema <> Me.IdModuloSistema Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorLogErros(ByRef dal As ILogErrosDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()

        Dim dal As ILogErrosDAL = FabricaDeDados.FabricarLogErrosDAL
        Dim listaDeErros As New Generic.List(Of ExceptionValidacaoVO)
        Dim icHouveErro As Boolean = False

        Dim NoCheckSumAtual As Int32

        ' A stored checksum of 7 against a held 5 means the row changed after it was read, so the
        ' update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then

            NoCheckSumAtual = dal._obterNoCheckSum(Me.BDados, Me.IdLogErros)

            If NoCheckSumAtual <> Me.NoCheckSum Then
                listaDeErros.Add(New ExceptionValidacaoVO("IdLogErros", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icHouveErro = True
            End If

        End If

        ' Errors are gathered rather than thrown one at a time, so IdLogErros 0 and IdCliente 0
        ' together yield one exception with two entries.
        If Me.IdLogErros = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("IdLogErros", "Obrigatório"))
            icHouveErro = True
        End If
        If Me.IdCliente = 0 Then
            listaDeErros.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
            icHouveErro = True
        End If
        

        If icHouveErro = True Then
            ' One exception carries every collected entry, and its message names the key that was
            ' validated.
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdLogErros.ToString), Nothing, listaDeErros)
        End If

    End Sub

End Class
