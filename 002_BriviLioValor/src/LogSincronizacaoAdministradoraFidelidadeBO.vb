''' <summary>
''' Holds one synchronisation-log row identified by IdSincronizacaoAdministradoraFidelidade and
''' sends loading, saving and deleting through the DAL from FabricaDeDados with the current BDados.
''' Setters for the key and data fields raise _icFoiAtualizado only on a real change, and _consultar
''' clears it after loading. _salvar chooses insert or update from NoEdicaoObjeto, falling back to
''' the DAL's existence check by id, and both paths call _validar first. An update is sent only when
''' a copy reloaded from the database differs from this object. _validar's only rule is the checksum
''' match in Alterar mode, skipped when IcSincronizando is set.
''' </summary>
Public Class LogSincronizacaoAdministradoraFidelidadeBO

#Region "Atributos"

    Private _conexao As Common.DbConnection
    Private _dsChave As String
    Private _hrSincronizacao As DateTime
    Private _idSincronizacaoAdministradoraFidelidade As Integer
    Private _nmTabela As String
    ''' <summary>
    ''' Checksum from the last load; it is compared with the stored value before an Alterar and its
    ''' setter never raises the change flag.
    ''' </summary>
    Private _noCheckSum As Integer
    ''' <summary>
    ''' Selects the _salvar path and whether the checksum check runs.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns without checking anything.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing for a Boolean is False, so a new object starts out unchanged.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property DsChave As String
        Get
            Return _dsChave
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so setting an
            ' empty string on a fresh object does not raise the flag; NmTabela behaves the same
            ' way.
            If _dsChave <> value Then
                _dsChave = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property HrSincronizacao As Date
        Get
            Return _hrSincronizacao
        End Get
        Set(value As Date)
            If _hrSincronizacao <> value Then
                _hrSincronizacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IdSincronizacaoAdministradoraFidelidade As Integer
        Get
            Return _idSincronizacaoAdministradoraFidelidade
        End Get
        Set(value As Integer)
            ' The id is the only key used by _consultar, _existe, _excluir and _obterNoCheckSum,
            ' and changing it counts as a change.
            If _idSincronizacaoAdministradoraFidelidade <> value Then
                _idSincronizacaoAdministradoraFidelidade = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NmTabela As String
        Get
            Return _nmTabela
        End Get
        Set(value As String)
            If _nmTabela <> value Then
                _nmTabela = value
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

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

#End Region

#Region "Métodos públicos"

    ''' <summary>
    ''' Método responsável por limpar os dados do objeto LogSincronizacaoAdministradoraFidelidade
    ''' </summary>
    Public Sub Limpar()

        ' Fields are set directly, so the change flag is kept; strings become String.Empty, the
        ' time Date.MinValue, and the id and checksum 0, while NoEdicaoObjeto, IcSincronizando and
        ' BDados stay as they are.
        _dsChave = String.Empty
        _hrSincronizacao = Nothing
        _idSincronizacaoAdministradoraFidelidade = Nothing
        _nmTabela = String.Empty

        _noCheckSum = Nothing

    End Sub

    ''' <summary>
    ''' Método que retorna True se algum dado foi atualizado ou False se não foi atualizado
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        ' Later DAL calls, and clones made after this, use the new BDados.
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos internos"

    ''' <summary>
    ''' Método responsável por consultar um LogSincronizacaoAdministradoraFidelidade
    ''' </summary>
    Friend Sub _consultar()

        ' Nothing compares as 0 here, so an id of 0 is rejected before the DAL is reached.
        If IdSincronizacaoAdministradoraFidelidade = Nothing Then
            Throw New Exception("Erro na consulta da LogSincronizacaoAdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _dal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()
        Dim rd As Common.DbDataReader = Nothing

        Try

            rd = _dal._consultar(BDados, IdSincronizacaoAdministradoraFidelidade)

            ' Only the first row is read; when no row comes back, all fields keep their values.
            If rd.Read Then

                If rd("Ds_Chave") IsNot DBNull.Value Then
                    DsChave = CStr(rd("Ds_Chave"))
                Else
                    ' A NULL string column becomes String.Empty rather than Nothing, matching what
                    ' Limpar leaves.
                    DsChave = String.Empty
                End If

                If rd("Hr_Sincronizacao") IsNot DBNull.Value Then
                    HrSincronizacao = CDate(rd("Hr_Sincronizacao"))
                Else
                    HrSincronizacao = Nothing
                End If

                If rd("Id_SincronizacaoAdministradoraFidelidade") IsNot DBNull.Value Then
                    IdSincronizacaoAdministradoraFidelidade = CInt(rd("Id_SincronizacaoAdministradoraFidelidade"))
                Else
                    IdSincronizacaoAdministradoraFidelidade = Nothing
                End If

                If rd("Nm_Tabela") IsNot DBNull.Value Then
                    NmTabela = CStr(rd("Nm_Tabela"))
                Else
                    NmTabela = String.Empty
                End If

                If rd("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = CInt(rd("No_CheckSum"))
                Else
                    NoCheckSum = Nothing
                End If

            End If

            ' Clears any flag the setters raised, so a freshly loaded object, found or not,
            ' reports no changes.
            _icFoiAtualizado = False

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees the reader even when mapping a column throws.
            If rd IsNot Nothing Then rd.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Método resposável por incluir ou alterar um novo LogSincronizacaoAdministradoraFidelidade, utilizando como parâmetro o indicador da edição
    ''' </summary>
    Friend Sub _salvar()
        Try
            ' Any mode other than Incluir or Alterar lets the existence check by id decide.
            If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir Then
                _incluir()
            ElseIf _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
                _alterar()
            Else
                Dim _dal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()

                ' On this path the mode is not Alterar, so _validar skips the checksum check even
                ' when an update follows.
                If _dal._existe(BDados, IdSincronizacaoAdministradoraFidelidade) Then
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
    ''' Método responsável por incluir um LogSincronizacaoAdministradoraFidelidade
    ''' </summary>
    Friend Function _incluir() As Integer
        Try

            Dim _dal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()

            ' Validation can fail only in Alterar mode, so an insert made with any other mode is
            ' never stopped here.
            _validar()

            _dal._incluir(BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Método responsável por alterar um LogSincronizacaoAdministradoraFidelidade
    ''' </summary>
    Friend Function _alterar()

        Try

            'Realizar validação dos dados 
            _validar()

            Dim _dal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()

            ' Reloads the row through a clone and skips the write when nothing differs.
            If _registroFoiAlterado() Then
                _dal._alterar(BDados, Me)
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Friend Sub _excluir()

        Try
            Dim _dal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL()

            ' Deletes by id alone, without validation or a checksum check.
            _dal._excluir(BDados, IdSincronizacaoAdministradoraFidelidade)


        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Método responsável por verificar se houve modificação entre os dados do objeto em memória com os gravados no banco de dados
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean

        ' The clone gets only key and data fields and reloads by the same id; if no row exists it
        ' keeps the copied values, compares equal, and the result is False.
        Dim _objetoTemp As LogSincronizacaoAdministradoraFidelidadeBO = Me._clonarObjeto()
        _objetoTemp._consultar()

        Return Not Me._objetoEIgual(_objetoTemp)

    End Function

    ''' <summary>
    ''' Método responsável por clonar o objeto de LogSincronizacaoAdministradoraFidelidadeBO
    ''' </summary>
    Friend Function _clonarObjeto() As LogSincronizacaoAdministradoraFidelidadeBO

        ' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied; the clone uses this
        ' object's current BDados.
        Dim _objetoClonado As New LogSincronizacaoAdministradoraFidelidadeBO(BDados)
        _objetoClonado.DsChave = DsChave
        _objetoClonado.HrSincronizacao = HrSincronizacao
        _objetoClonado.IdSincronizacaoAdministradoraFidelidade = IdSincronizacaoAdministradoraFidelidade
        _objetoClonado.NmTabela = NmTabela

        Return _objetoClonado

    End Function

    ''' <summary>
    ''' Método responsável por verificar se os objetos de LogSincronizacaoAdministradoraFidelidade são iguais
    ''' </summary>
    Friend Function _objetoEIgual(ByVal LogSincronizacaoAdministradoraFidelidadeBO As LogSincronizacaoAdministradoraFidelidadeBO) As Boolean

        With LogSincronizacaoAdministradoraFidelidadeBO
            ' These string comparisons treat Nothing and empty as equal, and NoCheckSum is not
            ' compared at all.
            If .DsChave <> Me.DsChave Then Return False
            If .HrSincronizacao <> Me.HrSincronizacao Then Return False
            If .IdSincronizacaoAdministradoraFidelidade <> Me.IdSincronizacaoAdministradoraFidelidade Then Return False
            If .NmTabela <> Me.NmTabela Then Return False
        End With

        Return True

    End Function

    Private Function _consultarIdentificadorLogSincronizacaoAdministradoraFidelidade(ByRef dal As ILogSincronizacaoAdministradoraFidelidadeDAL) As Integer

        ' Asks the DAL for an identifier with the current BDados.
        Return dal._consultarIdentificador(BDados)

    End Function

    Private Sub _validar()

        Dim _baseDalLocal As ILogSincronizacaoAdministradoraFidelidadeDAL = FabricaDeDados.FabricarLogSincronizacaoAdministradoraFidelidadeDAL
        Dim _listaErros As New List(Of ExceptionValidacaoVO)
        Dim _existeErro As Boolean = False
        Dim _noCheckSumAtual As Integer

        ' Objects marked as synchronising skip the checksum check below.
        If (IcSincronizando) Then Return

        'Validação de Update
        If _noEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
            ' For example, a stored checksum of 9 against 8 held here adds a validation error and
            ' the update is refused.
            _noCheckSumAtual = _baseDalLocal._obterNoCheckSum(BDados, IdSincronizacaoAdministradoraFidelidade)
            If Not _noCheckSumAtual = Me.NoCheckSum Then
                _listaErros.Add(New ExceptionValidacaoVO("CdLogSincronizacaoAdministradoraFidelidade",
                                                         "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                                         "Obtenha uma nova pesquisa antes de alteralo" & "'"))
                _existeErro = True
            End If
        End If


        ' The checksum is the only rule in this class, so the exception carries at most one entry,
        ' and its message names the id.
        If _existeErro Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", _idSincronizacaoAdministradoraFidelidade.ToString), Nothing, _listaErros)
        End If


    End Sub

#End Region

End Class
