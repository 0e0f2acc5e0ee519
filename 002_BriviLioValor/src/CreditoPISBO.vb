''' <summary>
''' Holds one CreditoPIS record keyed by CdPessoaUsuaria, NoAnoApuracao, NoAnoCredito, NoMesApuracao
''' and NoMesCredito, and moves it between memory and the database through an ICreditoPISDAL that
''' FabricaDeDados supplies on each call. Data property setters raise _icFoiAtualizado only when a
''' value really changes, and _consultar clears that flag after loading a row. _salvar chooses
''' insert or update from NoEdicaoObjeto, or from an existence check on the five-part key when
''' neither edit state is set. An update reaches the DAL only when _registroFoiAlterado finds a
''' difference: it clones this object, reloads the clone from the database and compares the two
''' field by field. Every DAL call receives the BancoDeDados given to the constructor or to
''' DefinirBDados.
''' </summary>
Public Class CreditoPISBO

#Region "Atributos"
    Private _cdPessoaUsuaria As Int32
    Private _icSincronizado As Boolean
    Private _noAnoApuracao As Int32
    Private _noAnoCredito As Int32
    Private _noMesApuracao As Int32
    Private _noMesCredito As Int32
    Private _vlCredito As Decimal
    Private _vlCreditoDisponivelParaUtilizacao As Decimal
    Private _vlCreditoExtemporaneo As Decimal
    Private _vlCreditoPeriodoFuturo As Decimal
    Private _vlCreditoUtilizadoEmPeriodosAnteriores As Decimal
    Private _vlCreditoUtilizadoNessePeriodo As Decimal

    ''' <summary>
    ''' Its setter does not mark the object as changed. _clonarObjeto does not copy it and
    ''' _objetoEIgual does not compare it, so a checksum difference alone never triggers an update.
    ''' </summary>
    Private _noCheckSum As Int32

    ''' <summary>
    ''' Read by _salvar to choose between insert and update. Limpar does not reset it.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao

    ''' <summary>
    ''' While True, _validar returns at once, so _incluir and _alterar skip validation.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Dirty flag. Data setters set it on a real change, and _consultar clears it once loading
    ''' ends.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
#End Region

#Region "Construtores"
    ''' <summary>
    ''' Friend, so only code in the same assembly can create instances. The connection is stored as
    ''' given and passed to every DAL call.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Propriedades"
    Public Property CdPessoaUsuaria() As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(ByVal Value As Int32)
            ' Comparing first keeps the flag clear when a value is reassigned unchanged. Setting 5
            ' over 5 leaves _icFoiAtualizado as it was, while 5 over 4 sets it.
            If _cdPessoaUsuaria <> Value Then
                _cdPessoaUsuaria = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal Value As Boolean)
            If _icSincronizado <> Value Then
                _icSincronizado = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAnoApuracao() As Int32
        Get
            Return _noAnoApuracao
        End Get
        Set(ByVal Value As Int32)
            If _noAnoApuracao <> Value Then
                _noAnoApuracao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoAnoCredito() As Int32
        Get
            Return _noAnoCredito
        End Get
        Set(ByVal Value As Int32)
            If _noAnoCredito <> Value Then
                _noAnoCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMesApuracao() As Int32
        Get
            Return _noMesApuracao
        End Get
        Set(ByVal Value As Int32)
            If _noMesApuracao <> Value Then
                _noMesApuracao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoMesCredito() As Int32
        Get
            Return _noMesCredito
        End Get
        Set(ByVal Value As Int32)
            If _noMesCredito <> Value Then
                _noMesCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCredito() As Decimal
        Get
            Return _vlCredito
        End Get
        Set(ByVal Value As Decimal)
            If _vlCredito <> Value Then
                _vlCredito = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoDisponivelParaUtilizacao() As Decimal
        Get
            Return _vlCreditoDisponivelParaUtilizacao
        End Get
        Set(ByVal Value As Decimal)
            If _vlCreditoDisponivelParaUtilizacao <> Value Then
                _vlCreditoDisponivelParaUtilizacao = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoExtemporaneo() As Decimal
        Get
            Return _vlCreditoExtemporaneo
        End Get
        Set(ByVal Value As Decimal)
            If _vlCreditoExtemporaneo <> Value Then
                _vlCreditoExtemporaneo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoPeriodoFuturo() As Decimal
        Get
            Return _vlCreditoPeriodoFuturo
        End Get
        Set(ByVal Value As Decimal)
            If _vlCreditoPeriodoFuturo <> Value Then
                _vlCreditoPeriodoFuturo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoEmPeriodosAnteriores() As Decimal
        Get
            Return _vlCreditoUtilizadoEmPeriodosAnteriores
        End Get
        Set(ByVal Value As Decimal)
            If _vlCreditoUtilizadoEmPeriodosAnteriores <> Value Then
                _vlCreditoUtilizadoEmPeriodosAnteriores = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property VlCreditoUtilizadoNessePeriodo() As Decimal
        Get
            Return _vlCreditoUtilizadoNessePeriodo
        End Get
        Set(ByVal Value As Decimal)
            If _vlCreditoUtilizadoNessePeriodo <> Value Then
                _vlCreditoUtilizadoNessePeriodo = Value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal Value As Int32)
            ' Unlike the data properties, this setter does not touch _icFoiAtualizado.
            _noCheckSum = Value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal Value As Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = Value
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
    ''' Writes the fields directly rather than through the setters, so the dirty flag keeps its
    ''' value. NoEdicaoObjeto, IcSincronizando and BDados are left unchanged. Because all key parts
    ''' become 0, a later _consultar throws until they are set again.
    ''' </summary>
    Public Sub Limpar()

        _cdPessoaUsuaria = 0
        _icSincronizado = False
        _noAnoApuracao = 0
        _noAnoCredito = 0
        _noMesApuracao = 0
        _noMesCredito = 0
        _vlCredito = 0
        _vlCreditoDisponivelParaUtilizacao = 0
        _vlCreditoExtemporaneo = 0
        _vlCreditoPeriodoFuturo = 0
        _vlCreditoUtilizadoEmPeriodosAnteriores = 0
        _vlCreditoUtilizadoNessePeriodo = 0

        _noCheckSum = 0

    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the connection used by every later DAL call from this object.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub
#End Region

#Region "Métodos Friend"
    ''' <summary>
    ''' Loads the stored row for the current five-part key into this object, overwriting the values
    ''' in memory.
    ''' </summary>
    Friend Sub _consultar()

        ' Comparing an Int32 with Nothing compares it with 0, so any key part equal to 0 raises
        ' this exception before the database is queried. For example, NoMesCredito = 0 throws even
        ' when every other part is set.
        If Me.CdPessoaUsuaria = Nothing OrElse Me.NoAnoApuracao = Nothing _
        OrElse Me.NoAnoCredito = Nothing OrElse Me.NoMesApuracao = Nothing _
        OrElse Me.NoMesCredito = Nothing Then
            Throw New System.Exception("Erro na consulta da CreditoPIS, não foi informado o código para pesquisa")
        End If

        Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
        Dim _reader As System.Data.Common.DbDataReader = Nothing
        Try
            _reader = _dao._consultar(Me.BDados, Me.CdPessoaUsuaria, Me.NoAnoApuracao, Me.NoAnoCredito, Me.NoMesApuracao, Me.NoMesCredito)

            ' Only the first row is read. If none comes back, every property keeps its current
            ' value.
            If _reader.Read Then

                If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    Me.CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
                Else
                    ' Assigning Nothing gives the type's default: 0 for Int32 and Decimal, False
                    ' for Boolean. A NULL column therefore reads as zero or False.
                    Me.CdPessoaUsuaria = Nothing
                End If

                If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
                    Me.IcSincronizado = _reader("Ic_Sincronizado")
                Else
                    Me.IcSincronizado = Nothing
                End If

                If _reader("No_AnoApuracao") IsNot DBNull.Value Then
                    Me.NoAnoApuracao = _reader("No_AnoApuracao")
                Else
                    Me.NoAnoApuracao = Nothing
                End If

                If _reader("No_AnoCredito") IsNot DBNull.Value Then
                    Me.NoAnoCredito = _reader("No_AnoCredito")
                Else
                    Me.NoAnoCredito = Nothing
                End If

                If _reader("No_MesApuracao") IsNot DBNull.Value Then
                    Me.NoMesApuracao = _reader("No_MesApuracao")
                Else
                    Me.NoMesApuracao = Nothing
                End If

                If _reader("No_MesCredito") IsNot DBNull.Value Then
                    Me.NoMesCredito = _reader("No_MesCredito")
                Else
                    Me.NoMesCredito = Nothing
                End If

                If _reader("Vl_Credito") IsNot DBNull.Value Then
                    Me.VlCredito = _reader("Vl_Credito")
                Else
                    Me.VlCredito = Nothing
                End If

                If _reader("Vl_CreditoDisponivelParaUtilizacao") IsNot DBNull.Value Then
                    Me.VlCreditoDisponivelParaUtilizacao = _reader("Vl_CreditoDisponivelParaUtilizacao")
                Else
                    Me.VlCreditoDisponivelParaUtilizacao = Nothing
                End If

                If _reader("Vl_CreditoExtemporaneo") IsNot DBNull.Value Then
                    Me.VlCreditoExtemporaneo = _reader("Vl_CreditoExtemporaneo")
                Else
                    Me.VlCreditoExtemporaneo = Nothing
                End If

                If _reader("Vl_CreditoPeriodoFuturo") IsNot DBNull.Value Then
                    Me.VlCreditoPeriodoFuturo = _reader("Vl_CreditoPeriodoFuturo")
                Else
                    Me.VlCreditoPeriodoFuturo = Nothing
                End If

                If _reader("Vl_CreditoUtilizadoEmPeriodosAnteriores") IsNot DBNull.Value Then
                    Me.VlCreditoUtilizadoEmPeriodosAnteriores = _reader("Vl_CreditoUtilizadoEmPeriodosAnteriores")
                Else
                    Me.VlCreditoUtilizadoEmPeriodosAnteriores = Nothing
                End If

                If _reader("Vl_CreditoUtilizadoNessePeriodo") IsNot DBNull.Value Then
                    Me.VlCreditoUtilizadoNessePeriodo = _reader("Vl_CreditoUtilizadoNessePeriodo")
                Else
                    Me.VlCreditoUtilizadoNessePeriodo = Nothing
                End If

                If _reader("No_CheckSum") IsNot DBNull.Value Then
                    Me.NoCheckSum = _reader("No_CheckSum")
                Else
                    Me.NoCheckSum = 0
                End If

            End If

            ' The setters above raised the flag while copying columns, so it is cleared here to
            ' mark the object as matching the database. This also runs when no row was found.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether loading succeeds or throws.
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Persists the object. NoEdicaoObjeto = Incluindo always inserts and Alterando always updates,
    ''' without checking the database first.
    ''' </summary>
    Friend Sub _salvar()
        Try

            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
                _alterar()
            Else
                ' With any other edit state, the DAL decides whether a row with this key already
                ' exists, and the call becomes an update or an insert accordingly.
                Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
                If _dao._existe(Me.BDados, Me.CdPessoaUsuaria, Me.NoAnoApuracao, Me.NoAnoCredito, Me.NoMesApuracao, Me.NoMesCredito) Then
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
    ''' Validates, then hands the whole object to the DAL insert. A validation exception stops the
    ''' call before the DAL is reached.
    ''' </summary>
    Friend Function _incluir() As Int32
        Dim novoId As Int32

        Try
            Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
            _validar()

            _dao._incluir(Me.BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try

        Return novoId
    End Function

    ''' <summary>
    ''' Validates, then calls the DAL update only when the stored row differs from this object. An
    ''' unchanged record causes one extra read but no write.
    ''' </summary>
    Friend Function _alterar()

        Try
            _validar()
            Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
            If _registroFoiAlterado() Then
                _dao._alterar(Me.BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the five key parts alone, without validation or a check that the row exists.
    ''' </summary>
    Friend Sub _excluir()

        Try
            Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
            _dao._excluir(Me.BDados, Me.CdPessoaUsuaria, Me.NoAnoApuracao, Me.NoAnoCredito, Me.NoMesApuracao, Me.NoMesCredito)

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Compares this object with the database by reloading a copy. If VlCredito is 100 in memory
    ''' and 80 is stored, the clone reloads 80, the comparison fails and the result is True. If no
    ''' row matches the key, the clone keeps the copied values, so the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim CreditoPISBO As CreditoPISBO = _clonarObjeto()
        CreditoPISBO._consultar()

        Return Not _objetoEIgual(CreditoPISBO)
    End Function

    ''' <summary>
    ''' Builds a new object on the same connection and copies the twelve data properties through the
    ''' setters. NoCheckSum, NoEdicaoObjeto and IcSincronizando stay at their defaults in the copy.
    ''' </summary>
    Friend Function _clonarObjeto() As CreditoPISBO
        Dim CreditoPISBO As New CreditoPISBO(Me.BDados)
        With CreditoPISBO
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .IcSincronizado = Me.IcSincronizado
            .NoAnoApuracao = Me.NoAnoApuracao
            .NoAnoCredito = Me.NoAnoCredito
            .NoMesApuracao = Me.NoMesApuracao
            .NoMesCredito = Me.NoMesCredito
            .VlCredito = Me.VlCredito
            .VlCreditoDisponivelParaUtilizacao = Me.VlCreditoDisponivelParaUtilizacao
            .VlCreditoExtemporaneo = Me.VlCreditoExtemporaneo
            .VlCreditoPeriodoFuturo = Me.VlCreditoPeriodoFuturo
            .VlCreditoUtilizadoEmPeriodosAnteriores = Me.VlCreditoUtilizadoEmPeriodosAnteriores
            .VlCreditoUtilizadoNessePeriodo = Me.VlCreditoUtilizadoNessePeriodo
        End With

        Return CreditoPISBO
    End Function

    ''' <summary>
    ''' Checks the same twelve properties copied by _clonarObjeto in declaration order, returning
    ''' False at the first difference. NoCheckSum and the state flags are not compared.
    ''' </summary>
    Friend Function _objetoEIgual(CreditoPISBO As CreditoPISBO) As Boolean
        With CreditoPISBO
            If .CdPessoaUsuaria <> CdPessoaUsuaria Then
                Return False
            ElseIf .IcSincronizado <> IcSincronizado Then
                Return False
            ElseIf .NoAnoApuracao <> NoAnoApuracao Then
                Return False
            ElseIf .NoAnoCredito <> NoAnoCredito Then
                Return False
            ElseIf .NoMesApuracao <> NoMesApuracao Then
                Return False
            ElseIf .NoMesCredito <> NoMesCredito Then
                Return False
            ElseIf .VlCredito <> VlCredito Then
                Return False
            ElseIf .VlCreditoDisponivelParaUtilizacao <> VlCreditoDisponivelParaUtilizacao Then
                Return False
            ElseIf .VlCreditoExtemporaneo <> VlCreditoExtemporaneo Then
                Return False
            ElseIf .VlCreditoPeriodoFuturo <> VlCreditoPeriodoFuturo Then
                Return False
            ElseIf .VlCreditoUtilizadoEmPeriodosAnteriores <> VlCreditoUtilizadoEmPeriodosAnteriores Then
                Return False
            ElseIf .VlCreditoUtilizadoNessePeriodo <> VlCreditoUtilizadoNessePeriodo Then
                Return False
            End If
        End With

        Return True
    End Function
#End Region

#Region "Métodos Privates"
    ''' <summary>
    ''' Asks the given DAL for an identifier, passing only this object's connection.
    ''' </summary>
    Private Function _consultarIdentificadorCreditoPIS(ByRef dal As ICreditoPISDAL) As Int32
        Return dal._consultarIdentificador(Me.BDados)
    End Function

    ''' <summary>
    ''' Collects validation errors in _listaDeErros and throws them together as one
    ''' ErroValidacaoException.
    ''' </summary>
    Private Sub _validar()

        Dim _dao As ICreditoPISDAL = FabricaDeDados.FabricarCreditoPISDAL
        Dim _listaDeErros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
        Dim _possuiErros As Boolean = False

        ' Leaving before any check lets the object be saved while IcSincronizando is set.
        If IcSincronizando Then
            Return
        End If

        ' The message carries CdPessoaUsuaria, and the exception carries the whole error list for
        ' the caller.
        If _possuiErros Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdPessoaUsuaria.ToString), Nothing, _listaDeErros)
        End If
    End Sub

#End Region

End Class
