' Holds one city record, records whether a tracked property has changed, and loads, saves and
' deletes it through an ICidadeDAL obtained from FabricaDeDados. _salvar picks _incluir or
' _alterar from NoEdicaoObjeto; if neither is set, it asks the DAL whether the code already
' exists. Before writing, _alterar runs _validar and reloads a clone from the database, and it
' writes only if the clone's compared fields differ from the current values. ObterUF opens the
' shared BancoDeDados connection and returns a cached UFBO. The cache is rebuilt whenever
' Contexto.IdConexao changes or CdUF differs.
Imports BriviLio.Valor.Comum

Public Class CidadeBO

    Private _cdCidade As Integer
    Private _cdCidadeIBGE As Integer
    Private _cdEpFinal As String
    Private _cdEpInicial As String
    Private _cdUF As Integer
    Private _icSincronizado As Boolean
    Private _nmCidade As String
    Private _dsSiglaUF As String
    Private _nmUF As String
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Chooses the branch in _salvar, and _validar checks the checksum only when this is Alterar.
    ''' </summary>
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Assigning Nothing to a Boolean gives False. The tracked setters set it to True when a value
    ''' changes, and _consultar clears it after loading.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    ''' <summary>
    ''' Value of Contexto.IdConexao when _ufBO was built. A different value makes _obterUF build a
    ''' new UFBO.
    ''' </summary>
    Private _idConexaoCarregada As Integer
    ''' <summary>
    ''' Cached state loaded by _obterUF and reused while CdUF and the connection id stay the same.
    ''' </summary>
    Private _ufBO As UFBO

    ''' <summary>
    ''' The constructor is Friend, so only code in this assembly can create the object. The database
    ''' handle is shared with clones and the cached UFBO.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdCidade() As Integer
        Get
            Return _cdCidade
        End Get
        Set(ByVal value As Integer)
            ' The dirty flag is set only when the value really changes, so assigning the same
            ' value leaves FoiAtualizado unchanged.
            If Not _cdCidade = value Then
                _cdCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCidadeIBGE() As Integer
        Get
            Return _cdCidadeIBGE
        End Get
        Set(ByVal value As Integer)
            If Not _cdCidadeIBGE = value Then
                _cdCidadeIBGE = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpFinal() As String
        Get
            Return _cdEpFinal
        End Get
        Set(ByVal value As String)
            ' VB string <> treats Nothing and String.Empty as equal. Replacing Nothing with ""
            ' therefore does not mark the record as changed.
            If _cdEpFinal <> value Then
                _cdEpFinal = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdEpInicial() As String
        Get
            Return _cdEpInicial
        End Get
        Set(ByVal value As String)
            If _cdEpInicial <> value Then
                _cdEpInicial = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdUF() As Integer
        Get
            Return _cdUF
        End Get
        Set(ByVal value As Integer)
            If Not _cdUF = value Then
                _cdUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmCidade() As String
        Get
            Return _nmCidade
        End Get
        Set(ByVal value As String)
            If _nmCidade <> value Then
                _nmCidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsSiglaUF() As String
        Get
            Return _dsSiglaUF
        End Get
        Set(ByVal value As String)
            If _dsSiglaUF <> value Then
                _dsSiglaUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmUF() As String
        Get
            Return _nmUF
        End Get
        Set(ByVal value As String)
            If _nmUF <> value Then
                _nmUF = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, this setter does not set the dirty flag. The checksum is
            ' compared separately in _validar.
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

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Writes the fields directly rather than through the setters, so the dirty flag is untouched.
    ''' NoEdicaoObjeto, IcSincronizando, BDados and the cached UF are also left as they are.
    ''' </summary>
    Sub Limpar()
        _cdCidade = 0
        _cdCidadeIBGE = 0
        _cdEpFinal = String.Empty
        _cdEpInicial = String.Empty
        _cdUF = 0
        _icSincronizado = False
        _nmCidade = String.Empty
        _dsSiglaUF = String.Empty
        _nmUF = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    ''' <summary>
    ''' Loads by CdCidade only, passing zero and empty strings for the other DAL filters. When no
    ''' row is read, the fields keep their current values, but the dirty flag is still cleared.
    ''' </summary>
    Friend Sub _consultar()
        If CdCidade = 0 Then
            Throw New Exception("Erro na consulta da Cidade, não foi informado o código para pesquisa")
        End If

        Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim registro As Common.DbDataReader = Nothing

        Try
            registro = dal._consultar(BDados, CdCidade, 0, "", "")
            If registro.Read Then

                ' Each DBNull column becomes 0, String.Empty or False, so after a load no field is
                ' left as Nothing.
                If Not registro("Cd_Cidade") Is DBNull.Value Then
                    CdCidade = registro("Cd_Cidade")
                Else
                    CdCidade = 0
                End If

                If Not registro("Cd_CidadeIBGE") Is DBNull.Value Then
                    CdCidadeIBGE = registro("Cd_CidadeIBGE")
                Else
                    CdCidadeIBGE = 0
                End If

                If Not registro("Cd_EpFinal") Is DBNull.Value Then
                    CdEpFinal = registro("Cd_EpFinal")
                Else
                    CdEpFinal = String.Empty
                End If

                If Not registro("Cd_EpInicial") Is DBNull.Value Then
                    CdEpInicial = registro("Cd_EpInicial")
                Else
                    CdEpInicial = String.Empty
                End If

                If Not registro("Cd_UF") Is DBNull.Value Then
                    CdUF = registro("Cd_UF")
                Else
                    CdUF = 0
                End If

                If Not registro("Ic_Sincronizado") Is DBNull.Value Then
                    IcSincronizado = registro("Ic_Sincronizado")
                Else
                    IcSincronizado = False
                End If

                If Not registro("Nm_Cidade") Is DBNull.Value Then
                    NmCidade = registro("Nm_Cidade")
                Else
                    NmCidade = String.Empty
                End If

                If Not registro("Ds_SiglaUF") Is DBNull.Value Then
                    DsSiglaUF = registro("Ds_SiglaUF")
                Else
                    DsSiglaUF = String.Empty
                End If

                If Not registro("Nm_UF") Is DBNull.Value Then
                    NmUF = registro("Nm_UF")
                Else
                    NmUF = String.Empty
                End If

                If Not registro("No_CheckSum") Is DBNull.Value Then
                    NoCheckSum = registro("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If

            ' Loading goes through the setters, which set the dirty flag. Clearing it here makes a
            ' freshly loaded record report no changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, so it is released even when the DAL call or a
            ' conversion throws.
            If Not registro Is Nothing Then
                registro.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Example: when NoEdicaoObjeto is neither Incluir nor Alterar and _existe returns True for
    ''' CdCidade, the record is updated; otherwise it is inserted.
    ''' </summary>
    Friend Sub _salvar()

        Try
            If NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

                If dal._existe(BDados, CdCidade) Then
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
            Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            ' A new identifier is taken from the DAL before _validar runs, so the required
            ' CdCidade check passes for new records that had no code.
            If CdCidade = 0 Then
                CdCidade = _consultarIdentificadorCidade(dal)
            End If

            _validar()

            dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return CdCidade
    End Function

    ''' <summary>
    ''' Validation runs first and may throw on a checksum mismatch. The function returns CdCidade
    ''' after a write, but Exit Function returns Nothing when nothing differs from the stored row.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return CdCidade
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()

            dal._excluir(BDados, CdCidade)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone keeps CdCidade and is then reloaded from the database, so it holds the stored
    ''' values. If no row exists, the clone keeps the current values and compares equal, so no write
    ''' follows.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objOriginal As CidadeBO = _clonarObjeto()
        objOriginal._consultar()
        Return Not _objetoEIgual(objOriginal)
    End Function

    ''' <summary>
    ''' Copies only the seven fields that _objetoEIgual compares. DsSiglaUF, NmUF, NoCheckSum and
    ''' NoEdicaoObjeto are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As CidadeBO
        Dim registro As CidadeBO = New CidadeBO(BDados)
        With registro
            .CdCidade = CdCidade
            .CdCidadeIBGE = CdCidadeIBGE
            .CdEpFinal = CdEpFinal
            .CdEpInicial = CdEpInicial
            .CdUF = CdUF
            .IcSincronizado = IcSincronizado
            .NmCidade = NmCidade
        End With
        Return registro
    End Function

    ''' <summary>
    ''' Stops at the first differing field. DsSiglaUF, NmUF and NoCheckSum are not compared, so
    ''' changes only to those never trigger a write in _alterar.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal CidadeBO As CidadeBO) As Boolean
        With CidadeBO
            If Not .CdCidade = CdCidade Then
                Return False
            ElseIf Not .CdCidadeIBGE = CdCidadeIBGE Then
                Return False
            ElseIf .CdEpFinal <> CdEpFinal Then
                Return False
            ElseIf .CdEpInicial <> CdEpInicial Then
                Return False
            ElseIf Not .CdUF = CdUF Then
                Return False
            ElseIf Not .IcSincronizado = IcSincronizado Then
                Return False
            ElseIf .NmCidade <> NmCidade Then
                Return False
            Else
                Return True
            End If
        End With
    End Function

    Private Function _consultarIdentificadorCidade(ByRef dal As ICidadeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Opens the connection for the lookup and closes it in Finally, even when _obterUF throws.
    ''' </summary>
    Public Function ObterUF(Optional ByVal IcRefresh As Boolean = False) As UFBO
        Try
            BDados.AbrirConexao()
            Return _obterUF(IcRefresh)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Friend Function _obterUF(Optional ByVal IcRefresh As Boolean = False) As UFBO
        ' The cached UFBO is replaced when there is none or when the connection id has changed
        ' since it was built.
        If _ufBO Is Nothing Or Not _idConexaoCarregada = Contexto.IdConexao Then
            _ufBO = New UFBO(BDados)
            _idConexaoCarregada = Contexto.IdConexao
        End If

        ' A zero CdUF is rejected before any query, and the message names CdUF.
        If CdUF() = 0 Then
            Dim Campos As String = String.Empty

            If CdUF() = 0 Then Campos = "CdUF"

            Throw New Exception(" 'Na Cidade' quando foi pesquisar UF não foi informado o código " & Campos)
        End If

        ' Example: with CdUF 35 and a cached _ufBO whose CdUF is 35, the cache is returned without
        ' a query unless IcRefresh is True.
        If Not IcRefresh Then
            If CdUF() = _ufBO.CdUF Then
                Return _ufBO
            End If
        End If

        Try
            With _ufBO
                .CdUF = _cdUF
                ._consultar()
            End With
        Catch ex As Exception
            ' The cache is dropped on failure, so a half-loaded UFBO is never returned and the
            ' next call builds a new one.
            _ufBO = Nothing
            Throw ex
        End Try

        Return _ufBO
    End Function

    Private Sub _validar()
        Dim DAL As ICidadeDAL = FabricaDeDados.FabricarCidadeDAL()
        Dim LsExceptionValidacaoVO As New List(Of ExceptionValidacaoVO)
        Dim TemErro As Boolean = False

        ' While a sync is running, all checks are skipped, including the checksum comparison.
        If IcSincronizando Then
            Return
        End If

        If NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
            ' The stored checksum must equal the one held from the last load. Example: loaded with
            ' 7 while the database now holds 8 gives the outdated-record error.
            If Not DAL._obterNoCheckSum(BDados, CdCidade()) = NoCheckSum() Then
                LsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                TemErro = True
            End If
        End If

        If Me.CdCidade() = 0 Then
            LsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCidade", "Obrigatório"))
            TemErro = True
        End If

        ' VB string = treats Nothing as equal to String.Empty, so an unset name also fails this
        ' check.
        If Me.NmCidade() = String.Empty Then
            LsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("NmCidade", "Obrigatório"))
            TemErro = True
        End If

        If Me.CdUF() = 0 Then
            LsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdUF", "Obrigatório"))
            TemErro = True
        End If

        If Me.CdCidadeIBGE() = 0 Then
            LsExceptionValidacaoVO.Add(New ExceptionValidacaoVO("CdCidadeIBGE", "Obrigatório"))
            TemErro = True
        End If

        ' Every failed rule has been collected, so one ErroValidacaoException reports all of them
        ' together.
        If TemErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da cidade {0}", CdCidade().ToString()), Nothing, LsExceptionValidacaoVO)
        End If
    End Sub

End Class
