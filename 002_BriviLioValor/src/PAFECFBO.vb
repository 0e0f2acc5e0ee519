''' <summary>
''' Holds one record keyed by release and version numbers, tracks whether its data properties
''' changed, and saves it through a data-access object from FabricaDeDados. _consultar fills the
''' fields from a reader row, and _salvar chooses insert or update from NoEdicaoObjeto or, when that
''' is neither, from whether the key already exists. Both write paths call _validar first, which
''' rejects stale edits by comparing checksums. _alterar writes only when a fresh copy read from the
''' database differs from this instance. Every data call uses the BancoDeDados set by the
''' constructor or DefinirBDados.
''' </summary>
Public Class PAFECFBO
    Private _dtInstalacao As Date
    Private _icSincronizado As Boolean
    Private _noRelease As Integer
    Private _noVersao As Integer
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados

    End Sub

#End Region

#Region "Propriedades"
    Property DtInstalacao() As Date
        Get
            Return _dtInstalacao
        End Get
        Set(ByVal value As Date)
            ' The change flag is raised only when the value really differs, so assigning the same
            ' value leaves FoiAtualizado as it was.
            If _dtInstalacao <> value Then
                _dtInstalacao = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property IcSincronizado() As Boolean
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

    Property NoRelease() As Integer
        Get
            Return _noRelease
        End Get
        Set(ByVal value As Integer)
            If _noRelease <> value Then
                _noRelease = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoVersao() As Integer
        Get
            Return _noVersao
        End Get
        Set(ByVal value As Integer)
            If _noVersao <> value Then
                _noVersao = value

                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the data properties, this setter never raises the change flag, and
            ' _objetoEIgual ignores this value, so a checksum alone never triggers an update.
            _noCheckSum = value
        End Set
    End Property

    Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
#End Region

#Region "Declarações"

    ''' <summary>
    ''' Set by the data property setters and cleared by _consultar, and FoiAtualizado reports it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False

    Private _idConexaoCarregada As Integer

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Only the stored values are reset; the change flag, NoEdicaoObjeto and IcSincronizando keep
    ''' their current values.
    ''' </summary>
    Sub Limpar()

        _dtInstalacao = Date.MinValue
        _icSincronizado = False
        _noRelease = 0
        _noVersao = 0
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Metodos Internos ao Pacote ( DAL Padrao )"
    Friend Sub _consultar()
        ' Both key parts must be nonzero, so release 3 with version 0 throws before any query is
        ' made.
        If _noRelease = 0 OrElse _noVersao = 0 Then
            Throw New Exception("Erro na consulta da PAFECF, não foi informado o código para pesquisa")
        End If

        Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()

        Dim dr As Common.DbDataReader = Nothing

        Try

            dr = dal._consultar(BDados, _noRelease, _noVersao)

            ' When no row matches, the current values stay as they are, but the change flag is
            ' still cleared below.
            If dr.Read() Then
                If dr("Dt_Instalacao") IsNot DBNull.Value Then
                    DtInstalacao = dr("Dt_Instalacao")
                Else
                    DtInstalacao = Date.MinValue
                End If
                If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dr("Ic_Sincronizado")
                Else
                    ' Nothing becomes False for a Boolean and 0 for an Integer.
                    IcSincronizado = Nothing
                End If
                If dr("No_Release") IsNot DBNull.Value Then
                    NoRelease = dr("No_Release")
                Else
                    NoRelease = Nothing
                End If
                If dr("No_Versao") IsNot DBNull.Value Then
                    NoVersao = dr("No_Versao")
                Else
                    NoVersao = Nothing
                End If
                If dr("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dr("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If
            End If

            ' The setters above raise the change flag while loading, so it is cleared here and a
            ' freshly loaded object reports no changes.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees the reader both after a normal read and after an exception.
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub

    Friend Sub _salvar()

        Try


            ' An explicit edit mode decides directly; with any other mode the database is asked
            ' whether the key exists.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then

                _alterar()

            Else


                Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()

                ' For example, with release 2 and version 5 already stored and no mode set, the
                ' call is routed to _alterar.
                Dim jaExiste As Boolean = dal._existe(BDados, NoRelease, NoVersao)


                If jaExiste Then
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
            Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()
            ' A validation failure throws, so the insert is never reached.
            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()

        Try

            _validar()

            Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()

            ' If the stored row matches this instance field for field, no write is made.
            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If

            Return Nothing

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()

        Try
            Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()

            dal._excluir(BDados, NoRelease, NoVersao)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        Dim objBanco As PAFECFBO
        Dim objTela As PAFECFBO

        ' The copy carries the key, so _consultar reloads the stored row into it. If no row
        ' exists, the copied values stay, the comparison finds them equal, and nothing is written.
        objTela = _clonarObjeto()

        objTela._consultar()

        objBanco = objTela

        Return (Not _objetoEIgual(objBanco))
    End Function

    Friend Function _clonarObjeto() As PAFECFBO
        ' The copy shares this BancoDeDados but does not get NoCheckSum, NoEdicaoObjeto or
        ' IcSincronizando.
        Dim copiaObjeto As New PAFECFBO(BDados)

        With copiaObjeto
            .DtInstalacao = Me.DtInstalacao
            .IcSincronizado = Me.IcSincronizado
            .NoRelease = Me.NoRelease
            .NoVersao = Me.NoVersao
        End With

        Return copiaObjeto
    End Function

    Friend Function _objetoEIgual(PAFECFBO As PAFECFBO) As Boolean
        With PAFECFBO
            ' Only these four fields are compared; NoCheckSum and the edit mode play no part.
            If Not (.DtInstalacao = DtInstalacao) Then Return False
            If Not (.IcSincronizado = IcSincronizado) Then Return False
            If Not (.NoRelease = NoRelease) Then Return False
            If Not (.NoVersao = NoVersao) Then Return False
        End With

        Return True
    End Function

#End Region

#Region "Metodos Privados"

    Private Function _consultarIdentificadorPAFECF(ByRef dal As IPAFECFDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function
#End Region

#Region "Validar"
    Private Sub _validar()
        Dim dal As IPAFECFDAL = FabricaDeDados.FabricarPAFECFDAL()

        Dim listaException As New List(Of ExceptionValidacaoVO)

        Dim icErro As Boolean = False

        ' While synchronizing, every check is skipped, including the required key fields.
        If IcSincronizando Then Exit Sub

        If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' The checksum loaded with the record must still equal the stored one. For example,
            ' loaded 7 against a stored 8 means another save happened in between, and the edit is
            ' refused.
            If dal._obterNoCheckSum(BDados, NoRelease, NoVersao) <> Me.NoCheckSum Then
                listaException.Add(New ExceptionValidacaoVO("NoRelease", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                icErro = True
            End If
        End If

        If _noRelease = 0 Then
            listaException.Add(New ExceptionValidacaoVO("NoRelease", "Obrigatório"))
            icErro = True
        End If

        If _noVersao = 0 Then
            listaException.Add(New ExceptionValidacaoVO("NoVersao", "Obrigatório"))
            icErro = True
        End If

        ' All problems are collected before one exception is thrown, so the caller receives the
        ' whole list at once.
        If icErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da PAFECF {0}", _noRelease.ToString), Nothing, listaException)
        End If
    End Sub

#End Region
End Class
