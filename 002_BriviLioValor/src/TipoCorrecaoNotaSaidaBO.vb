' Holds one TipoCorrecaoNotaSaida row keyed by CdTipoCorrecaoNotaSaida alone and moves it to and
' from the database through the ITipoCorrecaoNotaSaidaDAL built by FabricaDeDados, over the shared
' BancoDeDados. Change-aware setters raise a dirty flag that _consultar clears after loading.
' _salvar chooses insert or update from NoEdicaoObjeto or, with neither mode set, from whether the
' key already exists. Both write paths run _validar first. An update then rereads the row into a
' copy and writes only when a compared field differs.
Imports Newtonsoft.Json

Public Class TipoCorrecaoNotaSaidaBO
    '			# Fim geração automatica

#Region "Propriedades"

    Private _cdTipoCorrecaoNotaSaida As Integer
    Public Property CdTipoCorrecaoNotaSaida() As Integer
        Get
            Return _cdTipoCorrecaoNotaSaida
        End Get

        Set(ByVal value As Integer)
            ' Raises the dirty flag only on an actual change; setting the key to its current value
            ' leaves the flag untouched.
            If _cdTipoCorrecaoNotaSaida <> value Then
                _cdTipoCorrecaoNotaSaida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Private _dsTipoCorrecaoNotaSaida As String
    Public Property DsTipoCorrecaoNotaSaida() As String
        Get
            Return _dsTipoCorrecaoNotaSaida
        End Get

        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so moving between
            ' them does not count as a change.
            If _dsTipoCorrecaoNotaSaida <> value Then
                _dsTipoCorrecaoNotaSaida = value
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

    ''' <summary>
    ''' Version value kept apart from the dirty flag; _validar checks it against the database before
    ''' an update.
    ''' </summary>
    Private _noCheckSum As Integer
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

    ''' <summary>
    ''' When True, _validar exits at once, skipping both the checksum and the required-key checks.
    ''' </summary>
    Private _icSincronizando As Boolean
    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get

        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property


    Private _BDados As Comum.BancoDeDados
    Public ReadOnly Property BDados() As Comum.BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag set by the setters, cleared by _consultar and read through FoiAtualizado.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer

#End Region

    ''' <summary>
    ''' Friend, so instances are created inside this assembly around the BancoDeDados that each DAL
    ''' call uses.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#Region "Métodos Públicos"

    ''' <summary>
    ''' Assigns the backing fields directly, so the dirty flag, edit mode and sync marker are not
    ''' changed.
    ''' </summary>
    Public Sub Limpar()
        _cdTipoCorrecaoNotaSaida = 0 'C
        _dsTipoCorrecaoNotaSaida = String.Empty 'C
        _icSincronizado = False 'B
        _noCheckSum = 0 'I
        ' Fim geração automatica
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "CRUD"

    Friend Sub _consultar()
        ' A zero key equals Nothing for an Integer and stops the lookup before the DAL is called.
        If Me.CdTipoCorrecaoNotaSaida = Nothing Then Throw New Exception("Erro na consulta da TipoCorrecaoNotaSaida, não foi informado o código para pesquisa")

        Dim dao As ITipoCorrecaoNotaSaidaDAL = Nothing
        dao = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()

        Dim reader As Data.Common.DbDataReader = Nothing
        Try
            reader = dao._consultar(BDados, Me.CdTipoCorrecaoNotaSaida)
            ' Only the first row is read; with no row the current property values remain.
            If reader.Read Then
                If Not reader("Cd_TipoCorrecaoNotaSaida") Is DBNull.Value Then
                    Me.CdTipoCorrecaoNotaSaida = reader("Cd_TipoCorrecaoNotaSaida") 'TipoCorrecaoNotaSaida
                Else
                    Me.CdTipoCorrecaoNotaSaida = Nothing
                End If
                If Not reader("Ds_TipoCorrecaoNotaSaida") Is DBNull.Value Then
                    Me.DsTipoCorrecaoNotaSaida = reader("Ds_TipoCorrecaoNotaSaida") 'Tipo Correção Nota Saida
                Else
                    Me.DsTipoCorrecaoNotaSaida = String.Empty
                End If
                If Not reader("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = reader("Ic_Sincronizado") 'Sincronizado
                Else
                    ' Nothing for a Boolean is False, so a NULL flag loads as not synchronised.
                    Me.IcSincronizado = Nothing
                End If
                If Not reader("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = reader("No_CheckSum") 'CheckSum
                Else
                    Me.NoCheckSum = 0
                End If
            End If
            ' Cleared after loading, including when no row matched, so loaded values do not read
            ' as edits.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
    End Sub

    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                '######
                Dim dao As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()
                ' With no explicit mode, the existence of the key in the database decides between
                ' update and insert.
                If dao._existe(BDados, Me.CdTipoCorrecaoNotaSaida) Then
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
            'Inclui TipoCorrecaoNotaSaida
            Dim dao As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()
            ' Here _validar also rejects a zero key, so an insert with code 0 fails before
            ' reaching the DAL.
            _validar()

            dao._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()

            Dim dao As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()
            ' The DAL update runs only when the stored row differs from this object, so an
            ' unchanged save writes nothing.
            If _registroFoiAlterado() Then
                dao._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dao As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()
            dao._excluir(BDados, Me.CdTipoCorrecaoNotaSaida)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Métodos Auxiliares"
    Friend Function _registroFoiAlterado() As Boolean
        ' A fresh copy is loaded from the database so the comparison does not overwrite this
        ' object's values.
        Dim objTipoCorrecaoNotaSaida As TipoCorrecaoNotaSaidaBO = _clonarObjeto()
        objTipoCorrecaoNotaSaida._consultar()

        Return Not _objetoEIgual(objTipoCorrecaoNotaSaida)

    End Function

    Friend Function _clonarObjeto() As TipoCorrecaoNotaSaidaBO
        'Criar classe...'
        Dim result As New TipoCorrecaoNotaSaidaBO(BDados)
        ' The copy receives the key, description and sync flag through the setters and shares this
        ' BancoDeDados.
        With result
            .CdTipoCorrecaoNotaSaida = Me.CdTipoCorrecaoNotaSaida
            .DsTipoCorrecaoNotaSaida = Me.DsTipoCorrecaoNotaSaida
            .IcSincronizado = Me.IcSincronizado
            ' Fim geração automatica
        End With
        Return result
    End Function

    Friend Function _objetoEIgual(ByVal TipoCorrecaoNotaSaidaBO As TipoCorrecaoNotaSaidaBO) As Boolean
        Dim obj As TipoCorrecaoNotaSaidaBO

        obj = TipoCorrecaoNotaSaidaBO

        ' Returns False at the first mismatch among the three compared fields; NoCheckSum is not
        ' compared.
        If Not obj.CdTipoCorrecaoNotaSaida = Me.CdTipoCorrecaoNotaSaida Then
            Return False
        ElseIf Not obj.DsTipoCorrecaoNotaSaida = Me.DsTipoCorrecaoNotaSaida Then
            Return False
        ElseIf Not obj.IcSincronizado = Me.IcSincronizado Then
            Return False
            ' Fim geração automatica
        End If

        obj = Nothing

        Return True

    End Function

    ''TipoCorrecaoNotaSaida
    Private Function _consultarIdentificadorTipoCorrecaoNotaSaida(ByRef dal As ITipoCorrecaoNotaSaidaDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim dao As ITipoCorrecaoNotaSaidaDAL = FabricaDeDados.FabricarTipoCorrecaoNotaSaidaDAL()

        Dim listaException As New List(Of ExceptionValidacaoVO)
        Dim existeErro As Boolean = False


        If Me.IcSincronizando Then
            Exit Sub

        End If

        ' Optimistic concurrency check: e.g. NoCheckSum 3 held in memory while the database now
        ' returns 4 adds an error, and the update is refused.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            'Checksum
            Dim noCheckSumBanco As Integer = dao._obterNoCheckSum(BDados, Me.CdTipoCorrecaoNotaSaida)
            If Not noCheckSumBanco = Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("CdTipoCorrecaoNotaSaida", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                existeErro = True
            End If
        End If

        ' The key is required in every mode: 0 adds an "Obrigatório" entry, and with a stale
        ' checksum as well the exception carries two entries.
        If Me.CdTipoCorrecaoNotaSaida = Nothing Then
            listaException.Add(New ExceptionValidacaoVO("CdTipoCorrecaoNotaSaida", "Obrigatório"))
            existeErro = True
        End If


        ' All collected entries travel in one ErroValidacaoException whose message includes the
        ' key value.
        If existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Correção Nota Saida {0}", Me.CdTipoCorrecaoNotaSaida.ToString), , listaException)
        End If

    End Sub

#End Region


End Class 'TipoCorrecaoNotaSaidaBO
