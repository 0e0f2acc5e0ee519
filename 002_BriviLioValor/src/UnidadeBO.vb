''' <summary>
''' Holds one measurement-unit record (code, description, sync flag and checksum) and moves it to
''' and from the database through an IUnidadeDAL from FabricaDeDados, using the BancoDeDados given
''' at construction. _consultar loads the row matching CdUnidade. _salvar chooses insert or update
''' from NoEdicaoObjeto; when neither mode is set, it asks the DAL whether the code exists. Both
''' write paths run _validar first, which collects required-field errors and, in alteração mode,
''' rejects the save when the stored checksum differs from NoCheckSum. Updates are sent only when a
''' fresh read of the row differs from the values held in memory.
''' </summary>
Public Class UnidadeBO

#Region "Atributos"

    ''' <summary>
    ''' Set by _consultar to True when the query returned a row and to False otherwise; Limpar does
    ''' not reset it.
    ''' </summary>
    Private _IcFoiEncontradoRegistro As Boolean

    Private _cdUnidade As String

    Private _dsUnidadeMedida As String

    Private _icSincronizado As Boolean

    Private _noCheckSum As Integer

    ''' <summary>
    ''' Chooses the path taken in _salvar, and turns on the checksum check in _validar when it is
    ''' _alteracao.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' While True, _validar returns at once, so saves skip both the required-field checks and the
    ''' checksum check.
    ''' </summary>
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Nothing is False for a Boolean; only a setter that actually changes a value makes it True,
    ''' and nothing in this class clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

    Private _idConexaoCarregada As Integer
#End Region

#Region "Construtores"
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdUnidade() As String
        Get
            Return _cdUnidade
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so assigning "" to an
            ' unset code does not flag a change.
            If _cdUnidade <> value Then
                _cdUnidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DsUnidadeMedida() As String
        Get
            Return _dsUnidadeMedida
        End Get
        Set(ByVal value As String)
            If _dsUnidadeMedida <> value Then
                _dsUnidadeMedida = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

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

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            ' Unlike the three data properties, the checksum and the flags below do not mark the
            ' object as changed.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As Comum.Enumerador.TipoEdicao)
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

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Resets the four data fields directly rather than through setters, so the changed flag,
    ''' edition mode and found flag keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdUnidade = String.Empty
        _dsUnidadeMedida = String.Empty
        _icSincronizado = False
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' Also throws when CdUnidade is Nothing, because Nothing equals String.Empty in this
        ' comparison.
        If Me.CdUnidade = String.Empty Then
            Throw New System.Exception("Erro na consulta da Unidade, não foi informado o código para pesquisa")
        End If

        Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing

        Try
            dr = _UnidadeDAL._consultar(Me.BDados, Me.CdUnidade, "")

            ' Only the first row is read; when there is none, the properties keep their current
            ' values and only the found flag changes.
            If dr.Read Then
                If Not dr("Cd_Unidade") Is DBNull.Value Then
                    ' The code, description and sync flag are assigned through their setters, so
                    ' any column that differs from the current value sets the changed flag.
                    Me.CdUnidade = CType(dr("Cd_Unidade"), String)
                Else
                    Me.CdUnidade = String.Empty
                End If
                If Not dr("Ds_UnidadeMedida") Is DBNull.Value Then
                    Me.DsUnidadeMedida = CType(dr("Ds_UnidadeMedida"), String)
                Else
                    Me.DsUnidadeMedida = String.Empty
                End If
                If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                    Me.IcSincronizado = CType(dr("Ic_Sincronizado"), Boolean)
                Else
                    Me.IcSincronizado = Nothing
                End If
                If Not dr("No_CheckSum") Is DBNull.Value Then
                    Me.NoCheckSum = CType(dr("No_CheckSum"), Integer)
                Else
                    Me.NoCheckSum = 0
                End If
                _IcFoiEncontradoRegistro = True
            Else
                _IcFoiEncontradoRegistro = False
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                ' Closing in Finally releases the reader whether the read succeeded or threw.
                dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Faz a verificação se o objeto esta com a caracteristica de inclusão ou alteração(atualizado)
    ''' </summary>
    Friend Sub _salvar()
        Try

            ' With neither mode set, the database decides: a code already stored leads to
            ' _alterar, and an unknown code leads to _incluir.
            If (Not Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao._inclusao AndAlso
                    Not Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao._alteracao) Then
                Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()
                If _UnidadeDAL._existe(Me.BDados, Me.CdUnidade) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            Else
                If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao._inclusao Then
                    _incluir()
                ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao._alteracao Then
                    _alterar()
                End If
            End If

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _incluir() As Integer
        Dim _cdUnidade As Integer
        Try
            Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()

            ' Validation runs before the DAL call, so an object that fails validation never
            ' reaches the insert.
            Me._validar()

            _UnidadeDAL._incluir(Me.BDados, Me)

        Catch ex As System.Exception
            Throw ex
        End Try

        Return _cdUnidade

    End Function

    Friend Function _alterar() As Object
        Dim _resultado
        Try
            Me._validar()
            Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()
            ' Costs an extra database read; if the stored row matches the in-memory values, no
            ' update is issued.
            If Me._registroFoiAlterado Then

                _UnidadeDAL._alterar(Me.BDados, Me)

            End If


        Catch ex As System.Exception
            Throw ex
        End Try
        Return _resultado
    End Function

    Friend Sub _excluir()

        Try
            Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()

            _UnidadeDAL._excluir(Me.BDados, Me.CdUnidade)

        Catch ex As System.Exception
            Throw ex
        End Try

    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone receives the code, description and sync flag but not the checksum or edition
        ' mode, and it shares the same BancoDeDados.
        Dim _UnidadeBO As UnidadeBO = Me._clonarObjeto
        _UnidadeBO._consultar()
        ' If the row no longer exists, the clone keeps the copied values and compares equal, so
        ' this returns False. NoCheckSum plays no part in the comparison.
        Return Not Me._objetoEIgual(_UnidadeBO)
    End Function

    Friend Function _clonarObjeto() As UnidadeBO
        Dim _UnidadeBO As New UnidadeBO(Me.BDados)
        With _UnidadeBO
            .CdUnidade = Me.CdUnidade
            .DsUnidadeMedida = Me.DsUnidadeMedida
            .IcSincronizado = Me.IcSincronizado
        End With

        Return _UnidadeBO
    End Function

    Friend Function _objetoEIgual(ByVal UnidadeBO As UnidadeBO) As Boolean
        With UnidadeBO

            ' These "=" comparisons treat Nothing and "" as equal strings.
            If Not .CdUnidade = Me.CdUnidade Then
                Return False
            End If
            If Not .DsUnidadeMedida = Me.DsUnidadeMedida Then
                Return False
            End If
            If Not .IcSincronizado = Me.IcSincronizado Then
                Return False
            End If

        End With
        Return True
    End Function

    Private Function _consultarIdentificadorUnidade(ByRef dal As IUnidadeDAL) As Integer
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    Private Sub _validar()
        Dim _UnidadeDAL As IUnidadeDAL = FabricaDeDados.FabricarUnidadeDAL()
        Dim _errosDeValidacao As New List(Of ExceptionValidacaoVO)
        Dim _erroValidacao As Boolean = False

        If Me.IcSincronizando Then
            Exit Sub
        End If

        ' se está editando, verifica alteração por outro usuário
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao._alteracao Then
            ' The checksum loaded with the record must still match the stored one; a different
            ' value means the row was changed by someone else after it was read.
            If _UnidadeDAL._obterNoCheckSum(Me.BDados, Me.CdUnidade) <> Me.NoCheckSum Then
                _errosDeValidacao.Add(New ExceptionValidacaoVO("CdUnidade", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                _erroValidacao = True
            End If
        End If

        ' Every check runs before anything is thrown, so the exception carries all errors; for
        ' example, an empty code and an empty description give two entries.
        If Me.CdUnidade = String.Empty Then
            _errosDeValidacao.Add(New ExceptionValidacaoVO("CdUnidade", "Obrigatório"))
            _erroValidacao = True
        End If

        If Me.DsUnidadeMedida = String.Empty Then
            _errosDeValidacao.Add(New ExceptionValidacaoVO("DsUnidadeMedida", "Obrigatório"))
            _erroValidacao = True
        End If

        If _erroValidacao Then
            ' This is True for an empty code as well as for Nothing, so the message then shows 0
            ' in place of the code.
            If Me.CdUnidade = Nothing Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da Unidade {0}", 0), Nothing, _errosDeValidacao)
            Else
                Throw New ErroValidacaoException(String.Format("Erro na validação da Unidade {0}", Me.CdUnidade.ToString), Nothing, _errosDeValidacao)
            End If
        End If
    End Sub
#End Region

End Class
