''' <summary>
''' Holds one loyalty-program redemption record in memory and moves it to and from the database
''' through the DAL built by BriviLio.Valor.FabricaDeDados, passing the shared BancoDeDados on every
''' call. Tracked property setters raise a dirty flag only when a value really changes, and
''' _consultar clears that flag after loading a row. _salvar picks insert or update from
''' NoEdicaoObjeto, or asks the DAL whether the key exists for any other edit mode. Both paths run
''' _validar, which checks required fields and, in update mode, a stored checksum. Updates also
''' reload the stored row into a clone and skip the write when the compared fields match.
''' </summary>
Public Class ResgateProgramaFidelidadeBO
#Region "Variáveis Privadas"
    Private _conexao As System.Data.Common.DbConnection
    Private _cdBrindeFidelidade As Integer
    Private _hrResgateProgramaFidelidade As DateTime
    Private _icSincronizado As Boolean
    Private _noResgateProgramaFidelidade As Integer
    Private _qtBrindeFidelidade As Decimal
    Private _nmBrinde As String
    Private _cdContaFidelidade As Integer
    Private _dsDescricao As String
    Private _nmFuncionario As String
    Private _cdPessoaUsuaria As Integer
    ''' <summary>
    ''' Read with the row by _consultar; in update mode _validar compares it with the checksum the
    ''' DAL reports now, to refuse changes based on an outdated load.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once, so neither the required-field checks nor the checksum
    ''' check run.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag: set by the tracked setters when a value differs, read by FoiAtualizado, and
    ''' reset to False only at the end of _consultar; Limpar does not touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _cdFuncionario As Integer
    Private _cdVeiculo As String
    Private _qtPonto As Decimal
    Private _qtSaldo As Decimal
#End Region
#Region "Construtores"
    ''' <summary>
    ''' Friend, so instances are created only inside this assembly; the BancoDeDados kept here is
    ''' what BDados hands to every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region
    Public Property CdBrindeFidelidade() As Integer
        Get
            Return _cdBrindeFidelidade
        End Get
        Set(ByVal value As Integer)
            ' An equal value returns early, so assigning the same value does not mark the object
            ' as changed; every tracked setter follows this pattern.
            If _cdBrindeFidelidade = value Then Exit Property
            _cdBrindeFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property HrResgateProgramaFidelidade() As DateTime
        Get
            Return _hrResgateProgramaFidelidade
        End Get
        Set(ByVal value As DateTime)
            If Date.Compare(_hrResgateProgramaFidelidade, value) = 0 Then Exit Property
            _hrResgateProgramaFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado = value Then Exit Property
            _icSincronizado = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NoResgateProgramaFidelidade() As Integer
        Get
            Return _noResgateProgramaFidelidade
        End Get
        Set(ByVal value As Integer)
            If _noResgateProgramaFidelidade = value Then Exit Property
            _noResgateProgramaFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property QtBrindeFidelidade() As Decimal
        Get
            Return _qtBrindeFidelidade
        End Get
        Set(ByVal value As Decimal)
            If Decimal.Compare(_qtBrindeFidelidade, value) = 0 Then Exit Property
            _qtBrindeFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmBrinde() As String
        Get
            Return _nmBrinde
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and String.Empty as equal, so replacing one with
            ' the other does not raise the dirty flag.
            If _nmBrinde = value Then Exit Property
            _nmBrinde = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property CdContaFidelidade As Integer
        Get
            Return _cdContaFidelidade
        End Get
        Set(value As Integer)
            If _cdContaFidelidade = value Then Exit Property
            _cdContaFidelidade = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property DsDescricao As String
        Get
            Return _dsDescricao
        End Get
        Set(value As String)
            If _dsDescricao = value Then Exit Property
            _dsDescricao = value
            _icFoiAtualizado = True
        End Set
    End Property
    Public Property NmFuncionario As String
        Get
            Return _nmFuncionario
        End Get
        Set(value As String)
            If _nmFuncionario = value Then Exit Property
            _nmFuncionario = value
            _icFoiAtualizado = True
        End Set
    End Property
#Region "Propriedades do Sincronismo "
    ''' <summary>
    ''' The synchronisation properties in this region assign directly and never raise the dirty
    ''' flag.
    ''' </summary>
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            _cdPessoaUsuaria = value
        End Set
    End Property
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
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
#End Region
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#Region "Métodos"
    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag keeps its
    ''' value; _cdFuncionario, _cdVeiculo and the synchronisation fields other than the checksum are
    ''' left as they are.
    ''' </summary>
    Public Sub Limpar()
        _cdBrindeFidelidade = 0
        ' This literal is the default Date, the same value _validar rejects as missing for
        ' HrResgateProgramaFidelidade.
        _hrResgateProgramaFidelidade = #12:00:00 AM#
        _icSincronizado = Nothing
        _noResgateProgramaFidelidade = 0
        _qtBrindeFidelidade = 0
        _nmBrinde = String.Empty
        _noCheckSum = 0
        _cdContaFidelidade = 0
        _dsDescricao = String.Empty
        _qtPonto = 0
        _qtSaldo = 0
        _nmFuncionario = String.Empty
    End Sub
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the BancoDeDados that later DAL calls receive through BDados.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    Friend Sub _consultar()
        ' Nothing on an Integer is 0, so a zero key is refused before any query runs.
        If Me.NoResgateProgramaFidelidade = Nothing Then
            Throw New System.Exception("Erro na consulta da ResgateProgramaFidelidade, não foi informado o código para pesquisa")
        End If
        Dim dal As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the key is used as a filter; the other arguments go as Nothing and an empty
            ' string.
            dr = dal._consultar(BDados, Nothing, Nothing, Nothing, Nothing, Me.NoResgateProgramaFidelidade, "")
            ' Only the first row is read; if none comes back, every property keeps its previous
            ' value.
            If dr.Read Then
                ' Values pass through the setters and may raise the dirty flag, which is cleared
                ' once the row has been read; NULL columns become 0, an empty string or the
                ' default Date.
                If Not (dr("Cd_BrindeFidelidade") Is DBNull.Value) Then Me.CdBrindeFidelidade = CInt(dr("Cd_BrindeFidelidade")) Else Me.CdBrindeFidelidade = Nothing
                If Not (dr("Hr_ResgateProgramaFidelidade") Is DBNull.Value) Then Me.HrResgateProgramaFidelidade = CDate(dr("Hr_ResgateProgramaFidelidade")) Else Me.HrResgateProgramaFidelidade = #12:00:00 AM#
                If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then Me.IcSincronizado = CBool(dr("Ic_Sincronizado")) Else Me.IcSincronizado = Nothing
                If Not (dr("No_ResgateProgramaFidelidade") Is DBNull.Value) Then Me.NoResgateProgramaFidelidade = CInt(dr("No_ResgateProgramaFidelidade")) Else Me.NoResgateProgramaFidelidade = Nothing
                If Not (dr("Qt_BrindeFidelidade") Is DBNull.Value) Then Me.QtBrindeFidelidade = CDec(dr("Qt_BrindeFidelidade")) Else Me.QtBrindeFidelidade = 0
                If Not (dr("Nm_Brinde") Is DBNull.Value) Then Me.NmBrinde = CStr(dr("Nm_Brinde")) Else Me.NmBrinde = String.Empty
                If Not (dr("Ds_Descricao") Is DBNull.Value) Then Me.DsDescricao = CStr(dr("Ds_Descricao")) Else Me.DsDescricao = String.Empty
                If Not (dr("Cd_ContaFidelidade") Is DBNull.Value) Then Me.CdContaFidelidade = CInt(dr("Cd_ContaFidelidade")) Else Me.CdContaFidelidade = Nothing
                If Not (dr("Nm_Funcionario") Is DBNull.Value) Then Me.NmFuncionario = CStr(dr("Nm_Funcionario")) Else Me.NmFuncionario = String.Empty
                If Not (dr("Cd_Veiculo") Is DBNull.Value) Then Me.CdVeiculo = CStr(dr("Cd_Veiculo")) Else Me.CdVeiculo = String.Empty
                If Not (dr("Qt_Ponto") Is DBNull.Value) Then Me.QtPonto = CDec(dr("Qt_Ponto")) Else Me.QtPonto = 0
                If Not (dr("Qt_Saldo") Is DBNull.Value) Then Me.QtSaldo = CDec(dr("Qt_Saldo")) Else Me.QtSaldo = 0
                ' Loaded here because _validar needs it to detect a stale record in update mode.
                If Not (dr("No_CheckSum") Is DBNull.Value) Then Me.NoCheckSum = CInt(dr("No_CheckSum")) Else Me.NoCheckSum = Nothing
            End If
            ' Runs whether or not a row was found, so right after a load FoiAtualizado reports
            ' False.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader even when a column read or conversion throws.
            If Not dr Is Nothing Then dr.Close()
        End Try
    End Sub
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
                ' In this branch NoEdicaoObjeto is not Alterar, so the update path validates
                ' without the checksum check.
                If dal._existe(Me.BDados, Me.NoResgateProgramaFidelidade) Then
                    _alterar()
                Else
                    _incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Friend Function _incluir() As Integer
        Try
            Dim dal As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
            ' A zero key asks the DAL for a new identifier; it is stored on the object before
            ' validation, so the object keeps it even if _validar then throws.
            If Me.NoResgateProgramaFidelidade = 0 Then
                Me.NoResgateProgramaFidelidade = _consultarIdentificadorResgateProgramaFidelidade(dal)
            End If
            _validar()
            dal._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoResgateProgramaFidelidade
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns Object: the key after a write, or Nothing when
    ''' the stored row already matches and no update is sent.
    ''' </summary>
    Friend Function _alterar()
        Try
            ' Validation comes first, so a stale checksum or a missing field throws even when
            ' nothing would be written.
            _validar()
            Dim dal As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
            If Not _registroFoiAlterado() Then Exit Function
            dal._alterar(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
        Return Me.NoResgateProgramaFidelidade
    End Function
    Friend Sub _excluir()
        Try
            Dim dal As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
            ' Deletes by key alone; no validation or checksum check runs first.
            dal._excluir(Me.BDados, Me.NoResgateProgramaFidelidade)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a copy that carries the key, reloads it from the database and compares it with this
    ''' object; True means the stored row differs on a compared field. If no row is found, the copy
    ''' keeps the copied values, compares equal, and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim OUsuarioBOAberto As ResgateProgramaFidelidadeBO = Me._clonarObjeto
        OUsuarioBOAberto._consultar()
        Return Not Me._objetoEIgual(OUsuarioBOAberto)
    End Function
    ''' <summary>
    ''' Copies only the five fields that _objetoEIgual compares and shares the same BancoDeDados;
    ''' the key must be copied because _consultar refuses a zero key.
    ''' </summary>
    Friend Function _clonarObjeto() As ResgateProgramaFidelidadeBO
        Dim OResgateProgramaFidelidadeBO As New ResgateProgramaFidelidadeBO(Me.BDados)
        With OResgateProgramaFidelidadeBO
            .CdBrindeFidelidade = Me.CdBrindeFidelidade
            .HrResgateProgramaFidelidade = Me.HrResgateProgramaFidelidade
            .IcSincronizado = Me.IcSincronizado
            .NoResgateProgramaFidelidade = Me.NoResgateProgramaFidelidade
            .QtBrindeFidelidade = Me.QtBrindeFidelidade
        End With
        Return OResgateProgramaFidelidadeBO
    End Function
    ''' <summary>
    ''' Changes limited to other fields, such as DsDescricao or QtPonto, compare equal here, so
    ''' _alterar sends no update for them.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal ResgateProgramaFidelidadeBO As ResgateProgramaFidelidadeBO) As Boolean
        With ResgateProgramaFidelidadeBO
            If Not .CdBrindeFidelidade = Me.CdBrindeFidelidade Then Return False
            If Not Date.Compare(.HrResgateProgramaFidelidade, Me.HrResgateProgramaFidelidade) = 0 Then Return False
            If Not .IcSincronizado = Me.IcSincronizado Then Return False
            If Not .NoResgateProgramaFidelidade = Me.NoResgateProgramaFidelidade Then Return False
            If Not Decimal.Compare(.QtBrindeFidelidade, Me.QtBrindeFidelidade) = 0 Then Return False
        End With
        Return True
    End Function
    Private Function _consultarIdentificadorResgateProgramaFidelidade(ByRef dal As IResgateProgramaFidelidadeDAL) As Integer
        ' The new identifier comes from the DAL on the same BancoDeDados the insert will use.
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Neither loaded by _consultar nor cleared by Limpar, so it only changes when set directly.
    ''' </summary>
    Public Property CdFuncionario As Integer
        Get
            Return _cdFuncionario
        End Get
        Set(value As Integer)
            If _cdFuncionario = value Then Exit Property
            _cdFuncionario = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property CdVeiculo As String
        Get
            Return _cdVeiculo
        End Get
        Set(value As String)
            If _cdVeiculo = value Then Exit Property
            _cdVeiculo = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtPonto As Decimal
        Get
            Return _qtPonto
        End Get
        Set(value As Decimal)
            If Decimal.Compare(_qtPonto, value) = 0 Then Exit Property
            _qtPonto = value
            _icFoiAtualizado = True
        End Set
    End Property

    Public Property QtSaldo As Decimal
        Get
            Return _qtSaldo
        End Get
        Set(value As Decimal)
            If Decimal.Compare(_qtSaldo, value) = 0 Then Exit Property
            _qtSaldo = value
            _icFoiAtualizado = True
        End Set
    End Property

    Private Sub _validar()
        Dim DAL As IResgateProgramaFidelidadeDAL = BriviLio.Valor.FabricaDeDados.FabricarResgateProgramaFidelidadeDAL
        Dim Exceptions As New List(Of ExceptionValidacaoVO)
        Dim erroValidacao As Boolean = False

        If Me.IcSincronizando Then
            'Não valida o resgate na sincronização
            Exit Sub
        End If
        Dim CheckSumAtual As Integer
        ' Only in explicit update mode is the stored checksum read again and matched against
        ' NoCheckSum from the last load; for example, an object loaded with 10 fails here once the
        ' stored value is 11.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            CheckSumAtual = DAL._obterNoCheckSum(Me.BDados, Me.NoResgateProgramaFidelidade)
            If Not CheckSumAtual = Me.NoCheckSum Then
                Exceptions.Add(New ExceptionValidacaoVO("NoResgateProgramaFidelidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                erroValidacao = True
            End If
        End If
        ' Required checks treat the type's default as missing: key 0, the default Date, brinde
        ' code 0 and quantity 0 all fail.
        If Me.NoResgateProgramaFidelidade = Nothing Then
            Exceptions.Add(New ExceptionValidacaoVO("NoResgateProgramaFidelidade", "Obrigatório"))
            erroValidacao = True
        End If

        If Me.HrResgateProgramaFidelidade = Nothing Then
            Exceptions.Add(New ExceptionValidacaoVO("HrResgateProgramaFidelidade", "Obrigatório"))
            erroValidacao = True
        End If

        If Me.CdBrindeFidelidade = Nothing Then
            Exceptions.Add(New ExceptionValidacaoVO("CdBrindeFidelidade", "Obrigatório"))
            erroValidacao = True
        End If

        If Me.QtBrindeFidelidade = Nothing Then
            Exceptions.Add(New ExceptionValidacaoVO("QtBrindeFidelidade", "Obrigatório"))
            erroValidacao = True
        End If

        ' Failures are collected first, so a single ErroValidacaoException reports every failing
        ' field together.
        If erroValidacao Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.NoResgateProgramaFidelidade.ToString), Nothing, Exceptions)
        End If
    End Sub

#End Region
End Class
