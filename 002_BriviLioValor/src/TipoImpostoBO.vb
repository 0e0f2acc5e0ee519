' Holds one TipoImposto record in memory and moves it to and from the database through a DAL
' obtained from FabricaDeDados on each call, using the BancoDeDados given at construction or by
' DefinirBDados. The setters of the code, description and IcSincronizado raise an internal changed
' flag only when the value really differs, and _consultar loads the record by code and clears that
' flag afterwards. _salvar chooses insert or update from NoEdicaoObjeto, falling back to asking
' the DAL whether the code exists. Both insert and update pass through _validar, which here also
' demands a non-zero code; an update then reloads a clone and writes only if code, description or
' IcSincronizado differ from the stored row.
Imports System.ServiceModel
Imports BriviLio.Valor.Comum.Enumerador

Public Class TipoImpostoBO

    'Campos
    Private _cdTipoImposto As Integer
    Private _dsTipoImposto As String
    Private _icSincronizado As Boolean
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the branch in _salvar and turns on the check value comparison in _validar; setting
    ''' it never raises the changed flag.
    ''' </summary>
    Private _noEdicaoObjeto As TipoEdicao
    ''' <summary>
    ''' When True, _validar exits before any check, including the mandatory code check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Raised by the code, description and IcSincronizado setters on a real change; reset only by
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
    Private _idConexaoCarregada As Integer
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdTipoImposto As Integer
        Get
            Return _cdTipoImposto
        End Get
        Set(value As Integer)
            If _cdTipoImposto <> value Then
                _cdTipoImposto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsTipoImposto As String
        Get
            Return _dsTipoImposto
        End Get
        Set(value As String)
            ' Nothing and an empty string compare equal under VB string rules, so that change
            ' leaves the flag untouched.
            If _dsTipoImposto <> value Then
                _dsTipoImposto = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado As Boolean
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
    Public Property NoCheckSum As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As TipoEdicao)
            _noEdicaoObjeto = Value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal Value As Boolean)
            _icSincronizando = Value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Limpa as propriedades do objeto
    ''' </summary>
    Public Sub Limpar()

        ' Direct field writes skip the setters, so FoiAtualizado keeps returning what it did
        ' before clearing.
        _cdTipoImposto = Nothing
        _dsTipoImposto = String.Empty
        _icSincronizado = Nothing
        _noCheckSum = Nothing
    End Sub
    ''' <summary>
    ''' Retorna se foi atualizado
    ''' </summary>
    ''' <returns></returns>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function


    ''' <summary>
    ''' Mudar a base do banco de dados que este objeto utiliza
    ''' </summary>
    ''' <param name="BDados">Banco de dados novo</param>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()

        ' An Integer compared with Nothing is compared with 0, so code 0 is treated as not given.
        If Me.CdTipoImposto = Nothing Then
            Throw New Exception("Erro na consulta da TipoImposto, não foi informado o código para pesquisa")
        End If

        Dim objDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL
        Dim dr As Data.Common.DbDataReader = Nothing

        Try
            dr = objDAL._consultar(BDados, Me.CdTipoImposto)

            ' Only one row is read; when none is found current values stay, but the changed flag
            ' is reset anyway.
            If dr.Read Then

                If Not (dr("Cd_TipoImposto") Is DBNull.Value) Then
                    ' Each null column maps to 0, False or an empty string, which the setters then
                    ' compare against the held value.
                    Me.CdTipoImposto = dr("Cd_TipoImposto")
                Else
                    Me.CdTipoImposto = Nothing
                End If
                If Not (dr("Ds_TipoImposto") Is DBNull.Value) Then
                    Me.DsTipoImposto = dr("Ds_TipoImposto")
                Else
                    Me.DsTipoImposto = String.Empty
                End If
                If Not (dr("Ic_Sincronizado") Is DBNull.Value) Then
                    Me.IcSincronizado = dr("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not (dr("No_CheckSum") Is DBNull.Value) Then
                    Me.NoCheckSum = dr("No_CheckSum")
                Else
                    Me.NoCheckSum = Nothing
                End If
            Else
                'Não foi encontrado o objeto
            End If

            ' The setters above raised the flag while loading, so it is reset to mark the object
            ' as matching the database.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

    End Sub
    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim objDal As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL

                ' Neither mode set: an existing code leads to _alterar, where _validar skips the
                ' check value comparison since the mode is not Alteracao.
                If objDal._existe(BDados, Me.CdTipoImposto) Then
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
            Dim objDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL

            ' A refused object throws here and no insert is attempted.
            _validar()

            objDAL._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()

        Try
            _validar()

            Dim objDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL
            ' No write is issued when the stored code, description and IcSincronizado already
            ' match.
            If _registroFoiAlterado() Then
                objDAL._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            Dim objDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL
            objDAL._excluir(BDados, Me.CdTipoImposto)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean

        Dim objVO As TipoImpostoBO
        ' The clone keeps the copied values if _consultar finds no row, so then no change is
        ' reported; example: description "X" here and "Y" stored returns True.
        objVO = _clonarObjeto()
        objVO._consultar()
        Return Not _objetoEIgual(objVO)
    End Function

    Friend Function _clonarObjeto() As TipoImpostoBO

        ' NoCheckSum and the mode are not copied, because only the compared fields and the key are
        ' needed.
        Dim bcTipoImposto As New TipoImpostoBO(BDados)
        With bcTipoImposto
            .CdTipoImposto = CdTipoImposto
            .DsTipoImposto = DsTipoImposto
            .IcSincronizado = IcSincronizado
        End With
        Return bcTipoImposto
    End Function

    Friend Function _objetoEIgual(ByVal TipoImpostoBO As TipoImpostoBO) As Boolean

        With TipoImpostoBO
            ' NoCheckSum is ignored by this comparison.
            If .CdTipoImposto <> Me.CdTipoImposto Then Return False
            If .DsTipoImposto <> Me.DsTipoImposto Then Return False
            If .IcSincronizado <> Me.IcSincronizado Then Return False
            Return True
        End With
    End Function

#Region "Funcoes Privadas"
    Private Function _consultarIdentificadorTipoImposto(ByRef dal As ITipoImpostoDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()

        Dim objDAL As ITipoImpostoDAL = FabricaDeDados.FabricarTipoImpostoDAL
        Dim lstDeValidacoes As New Generic.List(Of ExceptionValidacaoVO)
        Dim icExisteErro As Boolean = False

        If IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = TipoEdicao.Alteracao Then
            ' The stored check value must match NoCheckSum as loaded; 3 loaded and 4 stored adds
            ' an error.
            Dim noCkValidacao As Integer = objDAL._obterNoCheckSum(BDados, Me.CdTipoImposto)
            If noCkValidacao <> Me.NoCheckSum Then
                lstDeValidacoes.Add(New ExceptionValidacaoVO("CdTipoImposto", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icExisteErro = True
            End If
        End If

        ' Runs for both insert and update, so code 0 is reported as a validation error rather than
        ' reaching the DAL or the reload in _registroFoiAlterado.
        If Me.CdTipoImposto = Nothing Then
            lstDeValidacoes.Add(New ExceptionValidacaoVO("CdTipoImposto", "Obrigatório"))
            icExisteErro = True
        End If

        If icExisteErro = True Then
            ' Both errors, when present, are thrown together in one exception.
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Imposto {0}", Me.CdTipoImposto.ToString), Nothing, lstDeValidacoes)
        End If

    End Sub
#End Region

End Class
