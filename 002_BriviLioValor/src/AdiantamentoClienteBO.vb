''' <summary>
''' Holds one customer advance record in memory and moves it to and from the database through the
''' data-access object returned by FabricaDeDados.FabricarAdiantamentoClienteDAL. Property setters
''' raise a shared dirty flag whenever a value really changes, and _consultar loads a row by the
''' pair CdAdiantamentoCliente and CdPessoaUsuaria and then clears that flag. _salvar chooses insert
''' or update from NoEdicaoObjeto, and asks the DAL whether the row exists when the mode is neither.
''' Both write paths call _validar first. On the update path, _registroFoiAlterado then reloads a
''' clone from the database and skips the write when the compared fields match.
''' </summary>
Public Class AdiantamentoClienteBO
    Private _conexao As System.Data.Common.DbConnection
    Private _cdAdiantamentoCliente As Integer
    Private _cdAgencia As Integer
    Private _cdBanco As Integer
    Private _cdCliente As Integer
    Private _nmPessoa As String
    Private _cdConta As Integer
    Private _cdHaver As Integer
    Private _cdPessoaUsuaria As Integer
    Private _dtAdiantamentoCliente As DateTime
    Private _icSincronizado As Boolean
    Private _noDestinoRecurso As Integer
    Private _noLancamentoCaixaGeral As Integer
    Private _noLanCcBancaria As Integer
    Private _vlAdiantamento As Decimal
    Private _cdCmc7Rec As String
    Private _dsHaver As String
    Private _cdTipoRecebimento As Integer
    Private _nmIdDocumentoRec As String
    Private _tpOperacao As Byte
    Private _cdTipoEmitente As Byte
    Private _cdTipoAvalista As Byte
    Private _cdCgcCpfEmitente As String
    Private _cdCgcCpfAvallista As String
    Private _dtLancamento As DateTime
    Private _cdCaixa As Integer
    Private _noRecebimento As Integer
    ''' <summary>
    ''' Loaded from the row by _consultar. In Alterar mode, _validar compares it with the check-sum
    ''' the DAL reports now, so a record that changed in the database after this object was loaded
    ''' fails validation.
    ''' </summary>
    Private _noCheckSum As Integer

    ''' <summary>
    ''' Set by the caller. _salvar branches on it, and _validar runs its checks only when it equals
    ''' Alterar.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before any check, so _incluir and _alterar reach the DAL without
    ''' validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag shared by every data property setter. It is raised only when a new value differs
    ''' from the stored one, and it is cleared at the end of _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False


    ''' <summary>
    ''' Only the BancoDeDados reference is kept; the same holder is handed to the clones and passed
    ''' to every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Each data property follows this pattern: assigning an equal value leaves _icFoiAtualizado
    ''' alone. For example, setting 5 over 5 keeps the flag, while setting 6 over 5 raises it.
    ''' </summary>
    Public Property CdAdiantamentoCliente() As Integer
        Get
            Return _cdAdiantamentoCliente
        End Get
        Set(ByVal x As Integer)
            If _cdAdiantamentoCliente <> x Then
                _cdAdiantamentoCliente = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdAgencia() As Integer
        Get
            Return _cdAgencia
        End Get
        Set(ByVal x As Integer)
            If _cdAgencia <> x Then
                _cdAgencia = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(ByVal x As Integer)
            If _cdBanco <> x Then
                _cdBanco = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdCliente() As Integer
        Get
            Return _cdCliente
        End Get
        Set(ByVal x As Integer)
            If _cdCliente <> x Then
                _cdCliente = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB string inequality treats Nothing and String.Empty as equal, so switching between them
    ''' does not raise the dirty flag.
    ''' </summary>
    Public Property NmPessoa() As String
        Get
            Return _nmPessoa
        End Get
        Set(ByVal x As String)
            If _nmPessoa <> x Then
                _nmPessoa = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdConta() As Integer
        Get
            Return _cdConta
        End Get
        Set(ByVal x As Integer)
            If _cdConta <> x Then
                _cdConta = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdHaver() As Integer
        Get
            Return _cdHaver
        End Get
        Set(ByVal x As Integer)
            If _cdHaver <> x Then
                _cdHaver = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property CdPessoaUsuaria() As Integer
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal x As Integer)
            If _cdPessoaUsuaria <> x Then
                _cdPessoaUsuaria = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property DtAdiantamentoCliente() As DateTime
        Get
            Return _dtAdiantamentoCliente
        End Get
        Set(ByVal x As DateTime)
            If _dtAdiantamentoCliente <> x Then
                _dtAdiantamentoCliente = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal x As Boolean)
            If _icSincronizado <> x Then
                _icSincronizado = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoDestinoRecurso() As Integer
        Get
            Return _noDestinoRecurso
        End Get
        Set(ByVal x As Integer)
            If _noDestinoRecurso <> x Then
                _noDestinoRecurso = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLancamentoCaixaGeral() As Integer
        Get
            Return _noLancamentoCaixaGeral
        End Get
        Set(ByVal x As Integer)
            If _noLancamentoCaixaGeral <> x Then
                _noLancamentoCaixaGeral = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property NoLanCcBancaria() As Integer
        Get
            Return _noLanCcBancaria
        End Get
        Set(ByVal x As Integer)
            If _noLanCcBancaria <> x Then
                _noLanCcBancaria = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property


    Public Property VlAdiantamento() As Decimal
        Get
            Return _vlAdiantamento
        End Get
        Set(ByVal x As Decimal)
            If _vlAdiantamento <> x Then
                _vlAdiantamento = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCmc7Rec() As String
        Get
            Return _cdCmc7Rec
        End Get
        Set(ByVal x As String)
            If _cdCmc7Rec <> x Then
                _cdCmc7Rec = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DsHaver() As String
        Get
            Return _dsHaver
        End Get
        Set(ByVal x As String)
            If _dsHaver <> x Then
                _dsHaver = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoRecebimento() As Integer
        Get
            Return _cdTipoRecebimento
        End Get
        Set(ByVal x As Integer)
            If _cdTipoRecebimento <> x Then
                _cdTipoRecebimento = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NmIdDocumentoRec() As String
        Get
            Return _nmIdDocumentoRec
        End Get
        Set(ByVal x As String)
            If _nmIdDocumentoRec <> x Then
                _nmIdDocumentoRec = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property TpOperacao() As Byte
        Get
            Return _tpOperacao
        End Get
        Set(ByVal x As Byte)
            If _tpOperacao <> x Then
                _tpOperacao = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoEmitente() As Byte
        Get
            Return _cdTipoEmitente
        End Get
        Set(ByVal x As Byte)
            If _cdTipoEmitente <> x Then
                _cdTipoEmitente = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdTipoAvalista() As Byte
        Get
            Return _cdTipoAvalista
        End Get
        Set(ByVal x As Byte)
            If _cdTipoAvalista <> x Then
                _cdTipoAvalista = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCgcCpfEmitente() As String
        Get
            Return _cdCgcCpfEmitente
        End Get
        Set(ByVal x As String)
            If _cdCgcCpfEmitente <> x Then
                _cdCgcCpfEmitente = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCgcCpfAvalista() As String
        Get
            Return _cdCgcCpfAvallista
        End Get
        Set(ByVal x As String)
            If _cdCgcCpfAvallista <> x Then
                _cdCgcCpfAvallista = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property DtLancamento() As DateTime
        Get
            Return _dtLancamento
        End Get
        Set(ByVal x As DateTime)
            If _dtLancamento <> x Then
                _dtLancamento = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property CdCaixa() As Integer
        Get
            Return _cdCaixa
        End Get
        Set(ByVal x As Integer)
            If _cdCaixa <> x Then
                _cdCaixa = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    Public Property NoRecebimento() As Integer
        Get
            Return _noRecebimento
        End Get
        Set(ByVal x As Integer)
            If _noRecebimento <> x Then
                _noRecebimento = x
                _icFoiAtualizado = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the data properties, this setter and the two below never touch _icFoiAtualizado, so
    ''' they do not count as edits.
    ''' </summary>
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal x As Integer)
            _noCheckSum = x
        End Set
    End Property
    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal x As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = x
        End Set
    End Property
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal x As Boolean)
            _icSincronizando = x
        End Set
    End Property
    ''' <summary>
    ''' Read-only here; DefinirBDados is the way to swap the database holder after construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly, so the dirty flag is not changed. _noEdicaoObjeto,
    ''' _icSincronizando and _BDados also keep their values. Dates return to Date.MinValue, which
    ''' _validar treats as a missing date.
    ''' </summary>
    Public Sub Limpar()
        _cdAdiantamentoCliente = 0
        _cdAgencia = 0
        _cdBanco = 0
        _cdCliente = 0
        _cdConta = 0
        _cdHaver = 0
        _cdPessoaUsuaria = 0
        _dtAdiantamentoCliente = Date.MinValue
        _icSincronizado = False
        _noDestinoRecurso = 0
        _noLancamentoCaixaGeral = 0
        _noLanCcBancaria = 0
        _vlAdiantamento = 0
        _cdCaixa = 0
        _cdCgcCpfAvallista = String.Empty
        _cdCgcCpfEmitente = String.Empty
        _cdCmc7Rec = String.Empty
        _cdTipoAvalista = 0
        _cdTipoEmitente = 0
        _cdTipoRecebimento = 0
        _dsHaver = String.Empty
        _dtLancamento = Date.MinValue
        _nmIdDocumentoRec = String.Empty
        _nmPessoa = String.Empty
        _tpOperacao = 0
        _noRecebimento = 0
        _noCheckSum = 0
    End Sub
    ''' <summary>
    ''' Reports whether any data setter changed a value since construction or the last _consultar.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function
    ''' <summary>
    ''' Replaces the holder used by later DAL calls and by clones made from this object afterwards.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
    ''' <summary>
    ''' Fills this object from the first row the DAL returns for its key. Both key parts must
    ''' already be set.
    ''' </summary>
    Friend Sub _consultar()

        ' A key part of 0 is rejected before any database call, so a freshly cleared object cannot
        ' be loaded.
        If Me.CdAdiantamentoCliente = 0 OrElse Me.CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da AdiantamentoCliente, não foi informado o código para pesquisa")
        End If
        Dim _dal As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
        Dim _leitor As System.Data.Common.DbDataReader = Nothing
        Try
            ' Only the identifier and the user code act as filters here; the other arguments are
            ' passed as 0, an empty string and Date.MinValue.
            _leitor = _dal._consultar(Me.BDados, Me.CdAdiantamentoCliente, 0, Me.CdPessoaUsuaria, "", Date.MinValue, Date.MinValue)
            ' Only the first row is read. When no row comes back, every property keeps its current
            ' value, but the dirty flag is still cleared below.
            If _leitor.Read() Then
                '1 - Testar atributo por nulo ou vazio => valor padrão
                If _leitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = _leitor("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = _leitor("Cd_PessoaUsuaria")
                End If
                If _leitor("Cd_AdiantamentoCliente") IsNot DBNull.Value Then
                    CdAdiantamentoCliente = _leitor("Cd_AdiantamentoCliente")
                Else
                    CdAdiantamentoCliente = 0
                End If

                ' The agency, bank and account columns also need IsNumeric. A value that cannot be
                ' read as a number, such as "12A", becomes 0 instead of raising a conversion
                ' error.
                If _leitor("Cd_AgenciaRec") IsNot DBNull.Value AndAlso IsNumeric(_leitor("Cd_AgenciaRec")) Then
                    CdAgencia = _leitor("Cd_AgenciaRec")
                Else
                    CdAgencia = 0
                End If

                If _leitor("Cd_BancoRec") IsNot DBNull.Value AndAlso IsNumeric(_leitor("Cd_BancoRec")) Then
                    CdBanco = _leitor("Cd_BancoRec")
                Else
                    CdBanco = 0
                End If

                If _leitor("Cd_Cliente") IsNot DBNull.Value Then
                    CdCliente = _leitor("Cd_Cliente")
                Else
                    CdCliente = 0
                End If
                If _leitor("Nm_Pessoa") IsNot DBNull.Value Then
                    NmPessoa = _leitor("Nm_Pessoa")
                Else
                    NmPessoa = String.Empty
                End If

                If _leitor("Cd_ContaRec") IsNot DBNull.Value AndAlso IsNumeric(_leitor("Cd_ContaRec")) Then
                    CdConta = _leitor("Cd_ContaRec")
                Else
                    CdConta = 0
                End If
                If _leitor("Cd_Haver") IsNot DBNull.Value Then
                    CdHaver = _leitor("Cd_Haver")
                Else
                    CdHaver = 0
                End If
                If _leitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = _leitor("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = 0
                End If
                If _leitor("Dt_AdiantamentoCliente") IsNot DBNull.Value Then
                    DtAdiantamentoCliente = _leitor("Dt_AdiantamentoCliente")
                Else
                    DtAdiantamentoCliente = Date.MinValue
                End If
                If _leitor("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = _leitor("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If
                If _leitor("No_DestinoRecurso") IsNot DBNull.Value Then
                    NoDestinoRecurso = _leitor("No_DestinoRecurso")
                Else
                    NoDestinoRecurso = 0
                End If
                If _leitor("No_LancamentoCaixaGeral") IsNot DBNull.Value Then
                    NoLancamentoCaixaGeral = _leitor("No_LancamentoCaixaGeral")
                Else
                    NoLancamentoCaixaGeral = 0
                End If
                If _leitor("No_LanCcBancaria") IsNot DBNull.Value Then
                    NoLanCcBancaria = _leitor("No_LanCcBancaria")
                Else
                    NoLanCcBancaria = 0
                End If
                If _leitor("Vl_Adiantamento") IsNot DBNull.Value Then
                    VlAdiantamento = _leitor("Vl_Adiantamento")
                Else
                    VlAdiantamento = 0D
                End If
                If _leitor("No_Recebimento") IsNot DBNull.Value Then
                    NoRecebimento = _leitor("No_Recebimento")
                Else
                    NoRecebimento = 0
                End If

                ' Keeping the loaded check-sum lets a later _validar in Alterar mode detect that
                ' the stored row moved on.
                If _leitor("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = _leitor("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Values just loaded count as unchanged, so the setters called above do not leave the
            ' object marked as edited.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on success and on error; the DAL call may have failed before it
            ' was assigned, hence the Nothing check.
            If _leitor IsNot Nothing Then
                _leitor.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Incluir always inserts and Alterar always updates. Any other mode asks the DAL whether the
    ''' key pair exists and updates or inserts to match.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                ' On this fallback path NoEdicaoObjeto is not Alterar, so the _validar call inside
                ' _alterar or _incluir adds no errors.
                Dim _dal As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
                If _dal._existe(Me.BDados, Me.CdAdiantamentoCliente, Me.CdPessoaUsuaria) Then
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
    ''' Returns the identifier of the inserted record, which was either set by the caller or
    ''' obtained here.
    ''' </summary>
    Friend Function _incluir() As Integer

        Try
            Dim _DAL As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
            ' An identifier of 0 means none has been assigned yet, so the DAL supplies one before
            ' insertion. The setter raises the dirty flag for it.
            If Me.CdAdiantamentoCliente = 0 Then
                Me.CdAdiantamentoCliente = _consultarIdentificadorAdiantamentoCliente(_DAL)
            End If


            ' All of the checks in _validar sit under the Alterar branch, so in Incluir mode this
            ' adds no errors.
            _validar()
            _DAL._incluir(Me.BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try

        Return Me.CdAdiantamentoCliente
    End Function
    ''' <summary>
    ''' Validates first and writes only if the database copy differs in the fields _objetoEIgual
    ''' compares. When they match, no DAL update is issued.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()
            Dim _DAL As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
            ' This reload adds another database round trip, and it runs only after validation
            ' succeeds.
            If _registroFoiAlterado() Then
                _DAL._alterar(Me.BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Deletes by the same key pair that _consultar and _existe use.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim _DAL As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
            _DAL._excluir(Me.BDados, Me.CdAdiantamentoCliente, Me.CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones the key and compared fields, reloads the clone from the database and compares. For
    ''' example, if the stored VlAdiantamento is 100 and this object holds 150, the comparison fails
    ''' and True is returned. If the row is missing, the clone keeps the copied values and False is
    ''' returned.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim _AdiantamentoClienteBO As AdiantamentoClienteBO = Me._clonarObjeto()
        ' The clone's _consultar throws when CdAdiantamentoCliente or CdPessoaUsuaria is 0, so
        ' updating requires both key parts.
        _AdiantamentoClienteBO._consultar()
        Return Not Me._objetoEIgual(_AdiantamentoClienteBO)
    End Function

    ''' <summary>
    ''' Copies the same fourteen properties that _objetoEIgual compares. The other properties,
    ''' including NmPessoa, CdCaixa and NoCheckSum, stay at their defaults in the clone.
    ''' </summary>
    Friend Function _clonarObjeto() As AdiantamentoClienteBO
        Dim _clone As New AdiantamentoClienteBO(Me.BDados)
        With _clone
            .CdAdiantamentoCliente = Me.CdAdiantamentoCliente
            .CdAgencia = Me.CdAgencia
            .CdBanco = Me.CdBanco
            .CdCliente = Me.CdCliente
            .CdConta = Me.CdConta
            .CdHaver = Me.CdHaver
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtAdiantamentoCliente = Me.DtAdiantamentoCliente
            .IcSincronizado = Me.IcSincronizado
            .NoDestinoRecurso = Me.NoDestinoRecurso
            .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
            .NoLanCcBancaria = Me.NoLanCcBancaria
            .VlAdiantamento = Me.VlAdiantamento
            .NoRecebimento = Me.NoRecebimento
        End With

        Return _clone
    End Function
    ''' <summary>
    ''' Returns False at the first of fourteen properties that differ and True when all match. A
    ''' change made only to an uncompared property, such as CdTipoRecebimento or DsHaver, is
    ''' therefore seen as no change by _registroFoiAlterado.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal AdiantamentoClienteBO As AdiantamentoClienteBO) As Boolean
        With AdiantamentoClienteBO

            If .CdAdiantamentoCliente <> Me.CdAdiantamentoCliente Then Return False
            If .CdAgencia <> Me.CdAgencia Then Return False
            If .CdBanco <> Me.CdBanco Then Return False
            If .CdCliente <> Me.CdCliente Then Return False
            If .CdConta <> Me.CdConta Then Return False
            If .CdHaver <> Me.CdHaver Then Return False
            If .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then Return False
            If .DtAdiantamentoCliente <> Me.DtAdiantamentoCliente Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            If .NoDestinoRecurso <> Me.NoDestinoRecurso Then Return False
            If .NoLancamentoCaixaGeral <> Me.NoLancamentoCaixaGeral Then Return False
            If .NoLanCcBancaria <> Me.NoLanCcBancaria Then Return False
            If .VlAdiantamento <> Me.VlAdiantamento Then Return False
            If .NoRecebimento <> Me.NoRecebimento Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' The new identifier comes from the DAL using this object's database holder.
    ''' </summary>
    Private Function _consultarIdentificadorAdiantamentoCliente(ByRef dal As IAdiantamentoClienteDAL) As Integer

        Return dal._consultarIdentificador(Me.BDados)

    End Function
    ''' <summary>
    ''' Collects every failed rule into one list and throws a single ErroValidacaoException at the
    ''' end, so the caller sees all problems at once.
    ''' </summary>
    Private Sub _validar()
        Dim _DAL As IAdiantamentoClienteDAL = FabricaDeDados.FabricarAdiantamentoClienteDAL()
        Dim _listaErros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim _houveErro As Boolean = False

        ' The DAL object is already created when this early return happens, but no query runs.
        If IcSincronizando Then
            Return
        End If
        'Validar se o número de check-sum da edição é o mesmo da base de dados
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The check-sum is queried by the key pair. If the stored value is 7 and this object
            ' loaded 6, the update is refused as out of date.
            If _DAL._obterNoCheckSum(Me.BDados, Me.CdAdiantamentoCliente, Me.CdPessoaUsuaria) <> Me.NoCheckSum Then
                _listaErros.Add(New ExceptionValidacaoVO("CdAdiantamentoCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alterá-lo'"))
                _houveErro = True
            End If

            If Me.CdAdiantamentoCliente = 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdAdiantamentoCliente", "Obrigatório"))
                _houveErro = True
            End If
            If Me.CdCliente = 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdCliente", "Obrigatório"))
                _houveErro = True
            End If
            If Me.CdHaver = 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdAdiantamentoCliente", "Obrigatório CdHaver"))
                _houveErro = True
            End If
            ' Comparing a DateTime with Nothing compares it with Date.MinValue, so a date left at
            ' the Limpar default counts as missing.
            If Me.DtAdiantamentoCliente = Nothing Then
                _listaErros.Add(New ExceptionValidacaoVO("DtAdiantamentoCliente", "Obrigatório"))
                _houveErro = True
            End If

            ' When the computer name equals this literal, the closing date comes from a
            ' FechamentoDiarioBO loaded for the same user. On any other computer it comes from
            ' Contexto.EmpresaUsuariaBO.DtUltimoFechamento.
            If My.Computer.Name = "NBHOST01" Then
                Dim _fechamentoDiarioBO As FechamentoDiarioBO = New FechamentoDiarioBO(Me.BDados)

                With _fechamentoDiarioBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    ._consultar()
                    ' The advance date must be strictly later than the closing date. With a
                    ' closing date of the 10th, an advance on the 10th fails and one on the 11th
                    ' passes. The closing value is turned into a string and parsed back, so the
                    ' current culture's date format applies.
                    If Not (DtAdiantamentoCliente > Date.Parse(CStr(.DtFechamentoGerencial))) Then
                        _listaErros.Add(New ExceptionValidacaoVO("DtAdiantamentoCliente", "Fechamento diário incluído para esta data de recebimento"))
                        _houveErro = True
                    End If
                End With
            Else
                If Not (DtAdiantamentoCliente > Date.Parse(CStr(Contexto.EmpresaUsuariaBO.DtUltimoFechamento))) Then
                    _listaErros.Add(New ExceptionValidacaoVO("DtAdiantamentoCliente", "Fechamento diário incluído para esta data de recebimento"))
                    _houveErro = True
                End If
            End If

            If Me.CdPessoaUsuaria = 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdAdiantamentoCliente", "Codigo Pessoa Usuária Obrigatório"))
                _houveErro = True
            End If
            ' Zero and negative amounts both fail, so 0.00 is rejected just like -5.
            If Me.VlAdiantamento <= 0D Then
                _listaErros.Add(New ExceptionValidacaoVO("VlAdiantamento", "Obrigatório valor maior que zero"))
                _houveErro = True
            End If
            If Me.CdTipoRecebimento <= 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdTipoRecebimento", "Obrigatório"))
                _houveErro = True
            End If
            If Me.CdCaixa <= 0 Then
                _listaErros.Add(New ExceptionValidacaoVO("CdCaixa", "Obrigatório"))
                _houveErro = True
            End If
        End If

        ' The message carries the identifier, and the detailed field errors travel in _listaErros.
        ' Nothing is thrown when the list is empty.
        If _houveErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0} ", Me.CdAdiantamentoCliente.ToString()), Nothing, _listaErros)
        End If
    End Sub
End Class
