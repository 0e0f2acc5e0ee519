' Holds one cost centre per client record, keyed by CdCentroDeCustoCliente, CdCliente and
' CdPessoaUsuaria, and moves it to and from the database through an ICentroDeCustoClienteDAL that
' FabricaDeDados creates on each call. The property setters raise a dirty flag only when a value
' actually changes. _consultar copies a row in through those setters and then clears the flag.
' _salvar chooses insert or update from NoEdicaoObjeto, with an existence check as fallback. An
' update validates the stored checksum first, then re-reads the row into a clone, so the DAL
' update runs only when a compared field differs.
Imports System.Data.Common
Imports BriviLio.Valor.Comum.Enumerador

Public Class CentroDeCustoClienteBO

    Private _conexao As DbConnection

    Private _cdCentroDeCustoCliente As Integer
    Private _cdCliente As Integer
    Private _cdPessoaUsuaria As Integer
    Private _icSincronizado As Boolean
    Private _nmCentroDeCustoCliente As String
    Private _noModoControleFornecimento As Integer
    ''' <summary>
    ''' Checksum read with the row; in Alterar mode _validar compares it against the value now
    ''' stored for the same key.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Edit mode that drives _salvar's choice of insert, update or existence probe; only Alterar
    ''' turns on the checksum check in _validar.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' While True, _validar returns at once and enforces nothing.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: the change-detecting setters raise it and only the end of _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False



    Friend Sub New(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
    Public Property CdCentroDeCustoCliente() As Integer
        Get
            Return _cdCentroDeCustoCliente
        End Get
        Set(value As Integer)
            ' Assigning the value already held leaves the dirty flag untouched, so reloading
            ' identical data is not counted as a change.
            If _cdCentroDeCustoCliente <> value Then
                _cdCentroDeCustoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(value As Integer)
            If _cdCliente <> value Then
                _cdCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCentroDeCustoCliente() As String
        Get
            Return _nmCentroDeCustoCliente
        End Get
        Set(value As String)
            If _nmCentroDeCustoCliente <> value Then
                _nmCentroDeCustoCliente = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoModoControleFornecimento() As Integer
        Get
            Return _noModoControleFornecimento
        End Get
        Set(value As Integer)
            If _noModoControleFornecimento <> value Then
                _noModoControleFornecimento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Unlike the data properties, this setter never raises the dirty flag.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As TipoEdicao)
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
            Return Me._BDados
        End Get

    End Property

    ''' <summary>
    ''' Writes the backing fields directly instead of using the setters, so the dirty flag, edit
    ''' mode and sync flag keep their current values.
    ''' </summary>
    Public Sub Limpar()
        _cdCentroDeCustoCliente = 0
        _cdCliente = 0
        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _nmCentroDeCustoCliente = String.Empty
        _noModoControleFornecimento = 0
        _noCheckSum = False
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)

        _BDados = BDados

    End Sub

    ''' <summary>
    ''' All three key codes must be non-zero, or this throws before any database access. Each DBNull
    ''' column becomes 0, False or String.Empty. If the reader returns no row, the properties keep
    ''' their current values, and the dirty flag still ends up False.
    ''' </summary>
    Friend Sub _consultar()
        If CdCentroDeCustoCliente = 0 OrElse CdCliente = 0 OrElse CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da CentroDeCustoCliente, não foi informado o código para pesquisa")
        End If

        Dim dal As ICentroDeCustoClienteDAL
        dal = FabricaDeDados.FabricarCentroDeCustoClienteDAL
        ' Declared outside the Try so that Finally can close it; it stays Nothing if the query
        ' call itself throws.
        Dim dr As DbDataReader = Nothing

        Try
            dr = dal._consultar(Me.BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria, "", 0)
            If dr.Read Then
                If dr!Cd_CentroDeCustoCliente IsNot DBNull.Value Then CdCentroDeCustoCliente = dr!Cd_CentroDeCustoCliente Else CdCentroDeCustoCliente = 0
                If dr!Cd_Cliente IsNot DBNull.Value Then CdCliente = dr!Cd_Cliente Else CdCliente = 0
                If dr!Cd_PessoaUsuaria IsNot DBNull.Value Then CdPessoaUsuaria = dr!Cd_PessoaUsuaria Else CdPessoaUsuaria = 0
                If dr!Ic_Sincronizado IsNot DBNull.Value Then IcSincronizado = dr!Ic_Sincronizado Else IcSincronizado = False
                If dr!Nm_CentroDeCustoCliente IsNot DBNull.Value Then NmCentroDeCustoCliente = dr!Nm_CentroDeCustoCliente Else NmCentroDeCustoCliente = String.Empty
                If dr!No_ModoControleFornecimento IsNot DBNull.Value Then NoModoControleFornecimento = dr!No_ModoControleFornecimento Else NoModoControleFornecimento = 0
                If dr!No_CheckSum IsNot DBNull.Value Then NoCheckSum = dr!No_CheckSum Else NoCheckSum = 0

            End If
            ' Cleared after the loads above, because each setter may have raised the flag while
            ' the row was copied in.
            _icFoiAtualizado = False
        Catch err As Exception
            Throw err
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Incluir always inserts and Alterar always updates. Any other mode asks the DAL whether the
    ''' key exists and updates or inserts accordingly. In that fallback NoEdicaoObjeto is not
    ''' Alterar, so _validar skips the checksum comparison.
    ''' </summary>
    Friend Sub _salvar()

        Try

            If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
                Me._alterar()
            Else
                Dim dalCentroDeCustoCliente As ICentroDeCustoClienteDAL
                dalCentroDeCustoCliente = FabricaDeDados.FabricarCentroDeCustoClienteDAL()
                If dalCentroDeCustoCliente._existe(Me.BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If

        Catch err As Exception
            Throw err
        End Try

    End Sub


    ''' <summary>
    ''' Validation runs first, so a failing rule throws ErroValidacaoException before the DAL is
    ''' asked to insert this object.
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim dalCentroDeCustoCliente As ICentroDeCustoClienteDAL
            dalCentroDeCustoCliente = FabricaDeDados.FabricarCentroDeCustoClienteDAL()

            _validar()
            dalCentroDeCustoCliente._incluir(Me.BDados, Me)

        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' Validation runs before the comparison, so an outdated checksum fails even when no field
    ''' differs. The DAL update is skipped when the stored row already matches.
    ''' </summary>
    Friend Function _alterar()

        Try

            _validar()

            Dim dalCentroDeCustoCliente As ICentroDeCustoClienteDAL
            dalCentroDeCustoCliente = FabricaDeDados.FabricarCentroDeCustoClienteDAL()

            If _registroFoiAlterado() Then
                dalCentroDeCustoCliente._alterar(Me.BDados, Me)
            End If
        Catch err As Exception
            Throw err
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the three key codes alone, with no validation or checksum comparison beforehand.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim dalCentroDeCustoCliente As ICentroDeCustoClienteDAL
            dalCentroDeCustoCliente = FabricaDeDados.FabricarCentroDeCustoClienteDAL()
            dalCentroDeCustoCliente._excluir(Me.BDados, CdCentroDeCustoCliente, CdCliente, CdPessoaUsuaria)

        Catch err As Exception
            Throw err
        End Try
    End Sub

    ''' <summary>
    ''' The clone starts with this object's values and then reloads itself from the database. For
    ''' example, if only the name differs from the stored one, the clone holds the stored name and
    ''' this returns True. If no row is found, the clone keeps the copied values and this returns
    ''' False. A zero key code makes the clone's _consultar throw.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim centroDeCustoCliente As CentroDeCustoClienteBO = Me._clonarObjeto
        centroDeCustoCliente._consultar()

        Return Not Me._objetoEIgual(centroDeCustoCliente)
    End Function
    ''' <summary>
    ''' Copies the three keys and three data fields through the setters and shares this
    ''' BancoDeDados. The checksum, edit mode and sync flag are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As CentroDeCustoClienteBO
        Dim centroDeCustoCliente As New CentroDeCustoClienteBO(Me.BDados)
        With centroDeCustoCliente
            .CdCentroDeCustoCliente = Me.CdCentroDeCustoCliente
            .CdCliente = Me.CdCliente
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NmCentroDeCustoCliente = Me.NmCentroDeCustoCliente
            .NoModoControleFornecimento = Me.NoModoControleFornecimento
        End With
        Return centroDeCustoCliente
    End Function

    ''' <summary>
    ''' Checks the same six fields the clone receives and returns False at the first difference.
    ''' NoCheckSum plays no part in equality.
    ''' </summary>
    Friend Function _objetoEIgual(CentroDeCustoClienteBO As CentroDeCustoClienteBO) As Boolean
        With CentroDeCustoClienteBO
            If .CdCentroDeCustoCliente <> Me.CdCentroDeCustoCliente Then Return False
            If .CdCliente <> Me.CdCliente Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NmCentroDeCustoCliente <> Me.NmCentroDeCustoCliente Then Return False
            If .NoModoControleFornecimento <> Me.NoModoControleFornecimento Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorCentroDeCustoCliente(ByRef dal As ICentroDeCustoClienteDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Gathers failures into erros and throws a single ErroValidacaoException that carries the
    ''' whole list. The only rule here is the concurrency check: in Alterar mode, the checksum the
    ''' DAL reports for the key must equal the NoCheckSum read earlier.
    ''' </summary>
    Private Sub _validar()

        Dim dalKardex As ICentroDeCustoClienteDAL
        dalKardex = FabricaDeDados.FabricarCentroDeCustoClienteDAL

        Dim erros As New List(Of ExceptionValidacaoVO)

        Dim temErro As Boolean = False

        ' Sync runs skip every rule, including the checksum check.
        If Me.IcSincronizando Then
            Exit Sub
        End If

        If Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
            If dalKardex._obterNoCheckSum(Me.BDados, Me.CdCentroDeCustoCliente, Me.CdCliente, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                erros.Add(New ExceptionValidacaoVO(NameOf(CentroDeCustoClienteBO.CdCentroDeCustoCliente), "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                temErro = True
            End If
        End If

        If temErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdCentroDeCustoCliente.ToString), Nothing, erros)
        End If

    End Sub

End Class
