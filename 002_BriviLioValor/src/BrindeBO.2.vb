' Holds one gift record's fields, among them a decimal point quantity and two boolean markers, and
' tracks edits since the last load. Each tracked setter raises a shared change flag only when the
' value actually changes, and FoiAtualizado reports that flag; the loading code in the same class
' clears it after a read. NoCheckSum, NoEdicaoObjeto and IcSincronizando are plain storage that
' never raise the flag. The database handle comes from the constructor or DefinirBDados and is
' exposed read-only.
Partial Class BrindeBO

    Private _cdBrinde As Integer
    Public Property CdBrinde() As Integer
        Get
            Return _cdBrinde
        End Get
        Set(ByVal value As Integer)
            ' Assigning the value already held leaves the change flag untouched.
            If _cdBrinde <> value Then
                _cdBrinde = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _cdPessoaUsuaria As Integer
    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal value As Integer)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icDisponivelParaResgateDePontosFidelidade As Boolean
    Public Property IcDisponivelParaResgateDePontosFidelidade() As Boolean
        Get
            Return _icDisponivelParaResgateDePontosFidelidade
        End Get
        Set(ByVal value As Boolean)
            If _icDisponivelParaResgateDePontosFidelidade <> value Then
                _icDisponivelParaResgateDePontosFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _icSincronizado As Boolean
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If _icSincronizado <> value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _nmBrinde As String
    Public Property NmBrinde() As String
        Get
            Return _nmBrinde
        End Get
        Set(ByVal value As String)
            ' VB treats Nothing and String.Empty as equal here, so switching between them is not
            ' counted as a change.
            If _nmBrinde <> value Then
                _nmBrinde = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _qtPonto As Decimal
    Public Property QtPonto() As Decimal
        Get
            Return _qtPonto
        End Get
        Set(ByVal value As Decimal)
            ' Decimals compare by value, so assigning 10.0 over 10 is no change and the flag stays
            ' as it was.
            If _qtPonto <> value Then
                _qtPonto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _noCheckSum As Integer
    ''' <summary>
    ''' Holds the checksum loaded from the database for the concurrency test in validation; setting
    ''' it never raises the change flag.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Private _icSincronizando As Boolean
    ''' <summary>
    ''' When True, validation is skipped entirely.
    ''' </summary>
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Assigns the fields directly, so the change flag keeps its value; numbers become 0, booleans
    ''' False and the name empty. NoEdicaoObjeto, IcSincronizando and the handle are not reset.
    ''' </summary>
    Public Sub Limpar()
        Me._cdBrinde = Nothing
        Me._cdPessoaUsuaria = Nothing
        Me._icDisponivelParaResgateDePontosFidelidade = Nothing
        Me._icSincronizado = Nothing
        Me._nmBrinde = String.Empty
        Me._qtPonto = Nothing
        Me._noCheckSum = Nothing
    End Sub

    ''' <summary>
    ''' Becomes True on the first differing assignment to a tracked property and is cleared again by
    ''' a load.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Every later query and save of this object uses the handle given here.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub

    Private _idConexaoCarregada As Integer

End Class
