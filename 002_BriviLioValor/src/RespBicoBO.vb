' Holds one RespBico row keyed by bico, caixa, pessoa usuária and date, and tracks whether any
' data property changed since the last load. Persistence goes through an IRespBicoDAL that
' FabricaDeDados supplies on each call. _consultar fills the object from the database and clears
' the change flag. _salvar picks insert or update from NoEdicaoObjeto, or asks the DAL whether the
' key exists when the mode is neither. Both write paths run _validar first, and an update is sent
' only when a freshly loaded clone differs from this object.
Imports BriviLio.Valor.Exceptions

Public Class RespBicoBO

#Region "Atributos"

    Private _cdBico As Byte
    Private _cdCaixa As Int32
    Private _cdPessoaUsuaria As Int32
    Private _dtRespBico As DateTime
    Private _icSincronizado As Boolean
    Private _noEncerranteEletronicoAbertura As Double
    Private _noEncerranteEletronicoFechamento As Double
    Private _noEncerranteMecanicoAbertura As Double
    Private _noEncerranteMecanicoFechamento As Double
    Private _qtVenda As Double

    ''' <summary>
    ''' Filled from No_CheckSum by _consultar; in Edicao mode _validar compares it with the
    ''' database's current value, so it must come from a fresh load before editing.
    ''' </summary>
    Private _noCheckSum As Int32
    ''' <summary>
    ''' Selects the write path in _salvar and decides whether _validar runs the checksum test.
    ''' </summary>
    Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns at once without running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    ''' <summary>
    ''' Connection context passed to every DAL call and handed on to clones.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Set True by any data property setter whose value actually changes, and reset only by
    ''' _consultar.
    ''' </summary>
    Private _icFoiAtualizado As Boolean
    Private _idConexaoCarregada As Int32

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Friend, so instances are created inside this assembly; the BDados given is stored as is and
    ''' can be replaced later with DefinirBDados.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdBico As Byte
        Get
            Return _cdBico
        End Get
        Set(value As Byte)
            ' Assigning the value already held does not mark the object as changed; every data
            ' property below follows the same pattern.
            If _cdBico <> value Then
                _cdBico = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdCaixa As Int32
        Get
            Return _cdCaixa
        End Get
        Set(value As Int32)
            If _cdCaixa <> value Then
                _cdCaixa = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdPessoaUsuaria As Int32
        Get
            Return _cdPessoaUsuaria
        End Get
        Set(value As Int32)
            If _cdPessoaUsuaria <> value Then
                _cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property DtRespBico As DateTime
        Get
            Return _dtRespBico
        End Get
        Set(value As DateTime)
            If _dtRespBico <> value Then
                _dtRespBico = value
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

    ''' <summary>
    ''' The setter compares Doubles exactly, so any difference, however small, marks the object as
    ''' changed.
    ''' </summary>
    Public Property NoEncerranteEletronicoAbertura As Double
        Get
            Return _noEncerranteEletronicoAbertura
        End Get
        Set(value As Double)
            If _noEncerranteEletronicoAbertura <> value Then
                _noEncerranteEletronicoAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncerranteEletronicoFechamento As Double
        Get
            Return _noEncerranteEletronicoFechamento
        End Get
        Set(value As Double)
            If _noEncerranteEletronicoFechamento <> value Then
                _noEncerranteEletronicoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncerranteMecanicoAbertura As Double
        Get
            Return _noEncerranteMecanicoAbertura
        End Get
        Set(value As Double)
            If _noEncerranteMecanicoAbertura <> value Then
                _noEncerranteMecanicoAbertura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoEncerranteMecanicoFechamento As Double
        Get
            Return _noEncerranteMecanicoFechamento
        End Get
        Set(value As Double)
            If _noEncerranteMecanicoFechamento <> value Then
                _noEncerranteMecanicoFechamento = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property QtVenda As Double
        Get
            Return _qtVenda
        End Get
        Set(value As Double)
            If _qtVenda <> value Then
                _qtVenda = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the data properties, these three setters never touch the change flag, so setting them
    ''' does not make FoiAtualizado return True.
    ''' </summary>
    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(Value As Comum.Enumerador.TipoEdicao)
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
    ''' Writes the fields directly, so the change flag, NoEdicaoObjeto, IcSincronizando and BDados
    ''' keep their values; DtRespBico becomes DateTime.MinValue and IcSincronizado False.
    ''' </summary>
    Public Sub Limpar()
        _cdBico = 0
        _cdCaixa = 0
        _cdPessoaUsuaria = 0
        _dtRespBico = Nothing
        _icSincronizado = Nothing
        _noEncerranteEletronicoAbertura = 0
        _noEncerranteEletronicoFechamento = 0
        _noEncerranteMecanicoAbertura = 0
        _noEncerranteMecanicoFechamento = 0
        _qtVenda = 0
        _noCheckSum = 0
    End Sub

    ''' <summary>
    ''' True once a data property setter has changed a value since the last _consultar; a new object
    ''' starts as False.
    ''' </summary>
    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Métodos Friends"

    ''' <summary>
    ''' Loads the row for the current key into this object. CdBico, CdCaixa and CdPessoaUsuaria must
    ''' be non-zero, or a plain Exception is thrown before the DAL is touched; DtRespBico is passed
    ''' along without a check.
    ''' </summary>
    Friend Sub _consultar()
        If (CdBico = 0 OrElse CdCaixa = 0) OrElse CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da RespBico, não foi informado o código para pesquisa")

        Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
        Dim dtrResultados As Common.DbDataReader = Nothing

        Try
            dtrResultados = dal._consultar(BDados, CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
            ' Only the first row is read; if none comes back every property keeps its value, but
            ' the change flag is still cleared below.
            If dtrResultados.Read() Then
                ' A DBNull column sets the property to its type default (0, False or
                ' DateTime.MinValue), so after loading a null cannot be told apart from zero.
                If dtrResultados("Cd_Bico") IsNot DBNull.Value Then
                    CdBico = dtrResultados("Cd_Bico")
                Else
                    CdBico = Nothing
                End If

                If dtrResultados("Cd_Caixa") IsNot DBNull.Value Then
                    CdCaixa = dtrResultados("Cd_Caixa")
                Else
                    CdCaixa = Nothing
                End If

                If dtrResultados("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                    CdPessoaUsuaria = dtrResultados("Cd_PessoaUsuaria")
                Else
                    CdPessoaUsuaria = Nothing
                End If

                If dtrResultados("Dt_RespBico") IsNot DBNull.Value Then
                    DtRespBico = dtrResultados("Dt_RespBico")
                Else
                    DtRespBico = Nothing
                End If

                If dtrResultados("Ic_Sincronizado") IsNot DBNull.Value Then
                    IcSincronizado = dtrResultados("Ic_Sincronizado")
                Else
                    IcSincronizado = Nothing
                End If

                If dtrResultados("No_EncerranteEletronicoAbertura") IsNot DBNull.Value Then
                    NoEncerranteEletronicoAbertura = dtrResultados("No_EncerranteEletronicoAbertura")
                Else
                    NoEncerranteEletronicoAbertura = Nothing
                End If

                If dtrResultados("No_EncerranteEletronicoFechamento") IsNot DBNull.Value Then
                    NoEncerranteEletronicoFechamento = dtrResultados("No_EncerranteEletronicoFechamento")
                Else
                    NoEncerranteEletronicoFechamento = Nothing
                End If

                If dtrResultados("No_EncerranteMecanicoAbertura") IsNot DBNull.Value Then
                    NoEncerranteMecanicoAbertura = dtrResultados("No_EncerranteMecanicoAbertura")
                Else
                    NoEncerranteMecanicoAbertura = Nothing
                End If

                If dtrResultados("No_EncerranteMecanicoFechamento") IsNot DBNull.Value Then
                    NoEncerranteMecanicoFechamento = dtrResultados("No_EncerranteMecanicoFechamento")
                Else
                    NoEncerranteMecanicoFechamento = Nothing
                End If

                If dtrResultados("Qt_Venda") IsNot DBNull.Value Then
                    QtVenda = dtrResultados("Qt_Venda")
                Else
                    QtVenda = Nothing
                End If

                ' NoCheckSum goes through a setter that leaves the change flag alone.
                If dtrResultados("No_CheckSum") IsNot DBNull.Value Then
                    NoCheckSum = dtrResultados("No_CheckSum")
                Else
                    NoCheckSum = 0
                End If

            End If
            ' Cleared after the setters above have run, so the values just loaded do not count as
            ' user changes.
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader whether the read succeeded or threw.
            If dtrResultados IsNot Nothing Then dtrResultados.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Inclusao inserts and Edicao updates. Any other mode asks the DAL whether a row with this key
    ''' exists, updating it if so and inserting otherwise; on that path _validar skips the checksum
    ''' test because the mode is not Edicao.
    ''' </summary>
    Friend Sub _salvar()
        Try
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Edicao Then
                _alterar()
            Else
                If FabricaDeDados.FabricarRespBicoDAL()._existe(BDados, Me.CdBico, Me.CdCaixa, Me.CdPessoaUsuaria, Me.DtRespBico) Then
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
    ''' Validates and then hands the whole object to the DAL for insertion; a validation error stops
    ''' the call before any insert.
    ''' </summary>
    Friend Function _incluir() As Int32
        Try
            Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()

            _validar()

            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates first, then skips the DAL update when the stored row already matches this object,
    ''' so an unchanged record causes no write.
    ''' </summary>
    Friend Function _alterar()
        Try
            _validar()

            Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()

            If _registroFoiAlterado() Then
                dal._alterar(BDados, Me)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the four-part key without validating and without a checksum test.
    ''' </summary>
    Friend Sub _excluir()
        Try
            Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()

            dal._excluir(BDados, CdBico, CdCaixa, CdPessoaUsuaria, DtRespBico)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Clones the current values, reloads the clone from the database and compares the two.
    ''' Example: QtVenda is 50 here and 40 in the stored row, so the reloaded clone holds 40, the
    ''' comparison fails and this returns True. If no row is found, the clone keeps the copied
    ''' values and the result is False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim RespBicoConsistente As RespBicoBO = _clonarObjeto()

        RespBicoConsistente._consultar()

        Return Not _objetoEIgual(RespBicoConsistente)
    End Function

    ''' <summary>
    ''' Copies the key and the data properties into a new object sharing the same BDados.
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are not copied, and the clone's change flag
    ''' ends True because its setters ran.
    ''' </summary>
    Friend Function _clonarObjeto() As RespBicoBO
        Dim objClone As New RespBicoBO(BDados)

        With objClone
            .CdBico = Me.CdBico
            .CdCaixa = Me.CdCaixa
            .CdPessoaUsuaria = Me.CdPessoaUsuaria
            .DtRespBico = Me.DtRespBico
            .IcSincronizado = Me.IcSincronizado
            .NoEncerranteEletronicoAbertura = Me.NoEncerranteEletronicoAbertura
            .NoEncerranteEletronicoFechamento = Me.NoEncerranteEletronicoFechamento
            .NoEncerranteMecanicoAbertura = Me.NoEncerranteMecanicoAbertura
            .NoEncerranteMecanicoFechamento = Me.NoEncerranteMecanicoFechamento
            .QtVenda = Me.QtVenda
        End With

        Return objClone
    End Function

    ''' <summary>
    ''' Compares the ten data properties one by one and returns False at the first difference;
    ''' NoCheckSum plays no part in the result.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal RespBicoBO As RespBicoBO) As Boolean
        Dim objParaComprar As RespBicoBO = RespBicoBO

        With objParaComprar
            If .CdBico <> Me.CdBico Then
                Return False
            ElseIf .CdCaixa <> Me.CdCaixa Then
                Return False
            ElseIf .CdPessoaUsuaria <> Me.CdPessoaUsuaria Then
                Return False
            ElseIf .DtRespBico <> Me.DtRespBico Then
                Return False
            ElseIf .IcSincronizado <> Me.IcSincronizado Then
                Return False
            ElseIf .NoEncerranteEletronicoAbertura <> Me.NoEncerranteEletronicoAbertura Then
                Return False
            ElseIf .NoEncerranteEletronicoFechamento <> Me.NoEncerranteEletronicoFechamento Then
                Return False
            ElseIf .NoEncerranteMecanicoAbertura <> Me.NoEncerranteMecanicoAbertura Then
                Return False
            ElseIf .NoEncerranteMecanicoFechamento <> Me.NoEncerranteMecanicoFechamento Then
                Return False
            ElseIf .QtVenda <> Me.QtVenda Then
                Return False
            End If
            objParaComprar = Nothing
            Return True
        End With
    End Function

#End Region

#Region "Métodos Privados"
    ''' <summary>
    ''' Delegates the identifier query to the DAL using this object's BDados.
    ''' </summary>
    Private Function _consultarIdentificadorRespBico(ByRef dal As IRespBicoDAL) As Int32
        Return dal._consultarIdentificador(BDados)
    End Function

    ''' <summary>
    ''' Gathers every failed rule into one list and throws a single ErroValidacaoException carrying
    ''' it, so the caller sees all failing fields at once.
    ''' </summary>
    Private Sub _validar()
        Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()
        Dim excessoesValidacao As New List(Of ExceptionValidacaoVO)
        Dim ErrosDeValidacao As Boolean = False

        'Evita que ocorra loop infinito entre sincronizações
        If Me.IcSincronizando Then Exit Sub

        ' In Edicao mode the checksum now stored in the database must equal the one loaded into
        ' NoCheckSum; a mismatch means the row changed after it was read. The message is filed
        ' under CdPessoaUsuaria.
        If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Edicao Then
            Dim NoCheckSumBanco As Integer
            NoCheckSumBanco = dal._obterNoCheckSum(BDados, Me.CdBico, Me.CdCaixa, Me.CdPessoaUsuaria, Me.DtRespBico)
            If Not NoCheckSumBanco = Me.NoCheckSum Then
                excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdPessoaUsuaria), "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                ErrosDeValidacao = True
            End If
        End If

        If Me.CdPessoaUsuaria = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdPessoaUsuaria), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If Me.CdBico = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdBico), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If Me.CdCaixa = 0 Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.CdCaixa), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        ' Nothing here means DateTime.MinValue, the same value a DBNull load or Limpar leaves.
        If Me.DtRespBico = Nothing Then
            excessoesValidacao.Add(New ExceptionValidacaoVO(NameOf(Me.DtRespBico), "Obrigatório"))
            ErrosDeValidacao = True
        End If

        If ErrosDeValidacao Then
            ' The message includes CdPessoaUsuaria, which is 0 when that field is one of the
            ' failures.
            Throw New ErroValidacaoException(String.Format("Erro na validação da RespBico {0}", Me.CdPessoaUsuaria.ToString()), Nothing, excessoesValidacao)
        End If
    End Sub

#End Region

#Region "Métodos de DAL"

    ''' <summary>
    ''' Sends only the closing readings and the sale quantity for this key, each converted from
    ''' Double to Decimal with CDec; it runs neither _validar nor the change comparison.
    ''' </summary>
    Friend Sub _alterarRespBico()
        Dim dal As IRespBicoDAL = FabricaDeDados.FabricarRespBicoDAL()

        dal._alterarRespBico(Me.BDados, Me.CdPessoaUsuaria, Me.CdBico, Me.CdCaixa,
                             Me.DtRespBico, CDec(Me.NoEncerranteEletronicoFechamento), CDec(Me.NoEncerranteMecanicoFechamento), CDec(Me.QtVenda))
    End Sub

#End Region

End Class
