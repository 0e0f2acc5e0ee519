''' <summary>
''' Holds one check-output type record (bank code, flags, name, layout and report numbers, checksum)
''' and loads or persists it through a data-access object that FabricaDeDados creates anew in each
''' method. Setters of the data properties raise a dirty flag only when the value really changes,
''' and _consultar clears that flag after filling the object from a reader. _salvar chooses insert
''' or update from NoEdicaoObjeto, or by asking the data layer whether the code already exists. Both
''' write paths run _validar first, and _alterar writes only when a fresh copy reloaded from the
''' database differs in some compared field.
''' </summary>
Public Class TipoSaidaChequeBO
    Private _cdBanco As Integer
    Private _cdSaidaCheque As Integer
    Private _flAceitarChDataFutura As Boolean
    Private _flDigAgencia As Boolean
    Private _flDigConta As Boolean
    Private _flDigFornecedor As Boolean
    Private _flPedirConfirmacaoChDataFutura As Boolean
    Private _flSaidaParaBanco As Boolean
    ''' <summary>
    ''' Unlike _icSincronizando below, this value is stored, dirty-tracked, cloned and compared like
    ''' the other record fields.
    ''' </summary>
    Private _icSincronizado As Boolean
    Private _nmSaidaCheque As String
    Private _noLayOutExportacao As Byte
    Private _noRelatorio As Byte
    ''' <summary>
    ''' Not dirty-tracked, cloned or compared; _validar checks it against the checksum the data
    ''' layer returns when the edit mode is Alteracao.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    ''' <summary>
    ''' When True, _validar returns before running any check.
    ''' </summary>
    Private _icSincronizando As Boolean
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Nothing on a Boolean is False, so a new object starts as not updated.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Public Property CdBanco() As Integer
        Get
            Return _cdBanco
        End Get
        Set(value As Integer)
            ' Comparing before assigning means that setting the current value again leaves the
            ' dirty flag as it was. The same pattern repeats in each tracked setter below.
            If _cdBanco <> value Then
                _cdBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property CdSaidaCheque() As Integer
        Get
            Return _cdSaidaCheque
        End Get
        Set(value As Integer)
            If _cdSaidaCheque <> value Then
                _cdSaidaCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlAceitarChDataFutura() As Boolean
        Get
            Return _flAceitarChDataFutura
        End Get
        Set(value As Boolean)
            If _flAceitarChDataFutura <> value Then
                _flAceitarChDataFutura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlDigAgencia() As Boolean
        Get
            Return _flDigAgencia
        End Get
        Set(value As Boolean)
            If _flDigAgencia <> value Then
                _flDigAgencia = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlDigConta() As Boolean
        Get
            Return _flDigConta
        End Get
        Set(value As Boolean)
            If _flDigConta <> value Then
                _flDigConta = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlDigFornecedor() As Boolean
        Get
            Return _flDigFornecedor
        End Get
        Set(value As Boolean)
            If _flDigFornecedor <> value Then
                _flDigFornecedor = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlPedirConfirmacaoChDataFutura() As Boolean
        Get
            Return _flPedirConfirmacaoChDataFutura
        End Get
        Set(value As Boolean)
            If _flPedirConfirmacaoChDataFutura <> value Then
                _flPedirConfirmacaoChDataFutura = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property FlSaidaParaBanco() As Boolean
        Get
            Return _flSaidaParaBanco
        End Get
        Set(value As Boolean)
            If _flSaidaParaBanco <> value Then
                _flSaidaParaBanco = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property IcSincronizado() As Boolean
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

    Public Property NmSaidaCheque() As String
        Get
            Return _nmSaidaCheque
        End Get
        Set(value As String)
            ' With VB string comparison, Nothing and an empty string compare equal, so switching
            ' between them does not mark the object as updated.
            If _nmSaidaCheque <> value Then
                _nmSaidaCheque = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoLayOutExportacao() As Byte
        Get
            Return _noLayOutExportacao
        End Get
        Set(value As Byte)
            If _noLayOutExportacao <> value Then
                _noLayOutExportacao = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoRelatorio() As Byte
        Get
            Return _noRelatorio
        End Get
        Set(value As Byte)
            If _noRelatorio <> value Then
                _noRelatorio = value
                _icFoiAtualizado = True
            End If
        End Set
    End Property

    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(value As Integer)
            ' Assigning the checksum never raises the dirty flag, so loading it does not make the
            ' record look edited.
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando() As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Resets only the record fields to their defaults, with the name set to an empty string. The
    ''' dirty flag, edit mode, sync flag and database handle keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdBanco = Nothing
        _cdSaidaCheque = Nothing
        _flAceitarChDataFutura = Nothing
        _flDigAgencia = Nothing
        _flDigConta = Nothing
        _flDigFornecedor = Nothing
        _flPedirConfirmacaoChDataFutura = Nothing
        _flSaidaParaBanco = Nothing
        _icSincronizado = Nothing
        _nmSaidaCheque = String.Empty
        _noLayOutExportacao = Nothing
        _noRelatorio = Nothing
        _noCheckSum = Nothing
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the handle that later data-layer calls use. A clone made earlier keeps the handle
    ''' it was given when it was created.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

    Friend Sub _consultar()
        ' For an Integer, Nothing is 0, so a code of 0 counts as not provided and the lookup is
        ' refused.
        If Me.CdSaidaCheque = Nothing Then
            Throw New Exception("Erro na consulta da TipoSaidaCheque, não foi informado o código para pesquisa")
        End If

        Dim dal As ITipoSaidaChequeDAL = Nothing
        Dim objDados As System.Data.Common.DbDataReader = Nothing
        dal = FabricaDeDados.FabricarTipoSaidaChequeDAL()
        Try
            objDados = dal._consultar(BDados, Me.CdSaidaCheque)
            ' If no row comes back, every property keeps its current value, but the dirty flag is
            ' still cleared below.
            If objDados.Read() Then
                ' Each column maps DBNull to the type default (0, False or an empty string).
                ' Assigning through the properties may raise the dirty flag, which is why it is
                ' reset after the load.
                If Not objDados("Cd_Banco") Is DBNull.Value Then CdBanco = CInt(objDados("Cd_Banco")) Else CdBanco = Nothing
                If Not objDados("Cd_SaidaCheque") Is DBNull.Value Then CdSaidaCheque = CInt(objDados("Cd_SaidaCheque")) Else CdSaidaCheque = Nothing
                If Not objDados("Fl_AceitarChDataFutura") Is DBNull.Value Then FlAceitarChDataFutura = CBool(objDados("Fl_AceitarChDataFutura")) Else FlAceitarChDataFutura = Nothing
                If Not objDados("Fl_DigAgencia") Is DBNull.Value Then FlDigAgencia = CBool(objDados("Fl_DigAgencia")) Else FlDigAgencia = Nothing
                If Not objDados("Fl_DigConta") Is DBNull.Value Then FlDigConta = CBool(objDados("Fl_DigConta")) Else FlDigConta = Nothing
                If Not objDados("Fl_DigFornecedor") Is DBNull.Value Then FlDigFornecedor = CBool(objDados("Fl_DigFornecedor")) Else FlDigFornecedor = Nothing
                If Not objDados("Fl_PedirConfirmacaoChDataFutura") Is DBNull.Value Then FlPedirConfirmacaoChDataFutura = CBool(objDados("Fl_PedirConfirmacaoChDataFutura")) Else FlPedirConfirmacaoChDataFutura = Nothing
                If Not objDados("Fl_SaidaParaBanco") Is DBNull.Value Then FlSaidaParaBanco = CBool(objDados("Fl_SaidaParaBanco")) Else FlSaidaParaBanco = Nothing
                If Not objDados("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = CBool(objDados("Ic_Sincronizado")) Else IcSincronizado = Nothing
                If Not objDados("Nm_SaidaCheque") Is DBNull.Value Then NmSaidaCheque = CStr(objDados("Nm_SaidaCheque")) Else NmSaidaCheque = String.Empty
                If Not objDados("No_LayOutExportacao") Is DBNull.Value Then NoLayOutExportacao = CByte(objDados("No_LayOutExportacao")) Else NoLayOutExportacao = Nothing
                If Not objDados("No_Relatorio") Is DBNull.Value Then NoRelatorio = CByte(objDados("No_Relatorio")) Else NoRelatorio = Nothing
                If Not objDados("No_CheckSum") Is DBNull.Value Then NoCheckSum = CInt(objDados("No_CheckSum")) Else NoCheckSum = Nothing
            End If
            _icFoiAtualizado = False
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and error, and only if the data layer returned
            ' one.
            If Not objDados Is Nothing Then objDados.Close()
        End Try
    End Sub


    Friend Sub _salvar()
        Try
            ' The explicit edit mode wins. Any other mode falls through to an existence check on
            ' CdSaidaCheque, and the update chosen that way skips the checksum test in _validar
            ' because the mode is not Alteracao.
            If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Inclusao Then
                _incluir()
            ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                _alterar()
            Else
                Dim dal As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL()
                If dal._existe(BDados, CdSaidaCheque) Then _alterar() Else _incluir()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try
            Dim dal As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL()
            _validar()
            ' Validation runs before the insert, so a validation error stops the write.
            dal._incluir(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            _validar()
            Dim dal As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL()
            ' If the reloaded copy matches in every compared field, no update is sent even though
            ' validation passed.
            If _registroFoiAlterado() Then dal._alterar(BDados, Me)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim dal As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL()
            ' Deletes by code alone, with no validation or checksum test.
            dal._excluir(BDados, CdSaidaCheque)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' The clone gets the current values, and _consultar then overwrites them with the stored row.
    ''' For example, if NmSaidaCheque was edited, the reloaded clone holds the old name, the
    ''' comparison fails and this returns True. If no row exists, the clone keeps the copied values
    ''' and this returns False.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim objTipoSaidaCheque As TipoSaidaChequeBO = _clonarObjeto()
        objTipoSaidaCheque._consultar()
        Return Not _objetoEIgual(objTipoSaidaCheque)
    End Function

    ''' <summary>
    ''' Copies the twelve fields that _objetoEIgual compares. The checksum, edit mode and sync flag
    ''' are not copied, so the clone's edit mode is its type default.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoSaidaChequeBO
        Dim objTipoSaidaCheque As New TipoSaidaChequeBO(BDados)
        With objTipoSaidaCheque
            .CdBanco = CdBanco
            .CdSaidaCheque = CdSaidaCheque
            .FlAceitarChDataFutura = FlAceitarChDataFutura
            .FlDigAgencia = FlDigAgencia
            .FlDigConta = FlDigConta
            .FlDigFornecedor = FlDigFornecedor
            .FlPedirConfirmacaoChDataFutura = FlPedirConfirmacaoChDataFutura
            .FlSaidaParaBanco = FlSaidaParaBanco
            .IcSincronizado = IcSincronizado
            .NmSaidaCheque = NmSaidaCheque
            .NoLayOutExportacao = NoLayOutExportacao
            .NoRelatorio = NoRelatorio
        End With
        Return objTipoSaidaCheque
    End Function

    ''' <summary>
    ''' Returns False at the first field that differs, over the same twelve fields that
    ''' _clonarObjeto copies.
    ''' </summary>
    Friend Function _objetoEIgual(TipoSaidaChequeBO As TipoSaidaChequeBO) As Boolean
        With TipoSaidaChequeBO
            If .CdBanco <> CdBanco Then Return False
            If .CdSaidaCheque <> CdSaidaCheque Then Return False
            If .FlAceitarChDataFutura <> FlAceitarChDataFutura Then Return False
            If .FlDigAgencia <> FlDigAgencia Then Return False
            If .FlDigConta <> FlDigConta Then Return False
            If .FlDigFornecedor <> FlDigFornecedor Then Return False
            If .FlPedirConfirmacaoChDataFutura <> FlPedirConfirmacaoChDataFutura Then Return False
            If .FlSaidaParaBanco <> FlSaidaParaBanco Then Return False
            If .IcSincronizado <> IcSincronizado Then Return False
            If .NmSaidaCheque <> NmSaidaCheque Then Return False
            If .NoLayOutExportacao <> NoLayOutExportacao Then Return False
            If .NoRelatorio <> NoRelatorio Then Return False
        End With
        Return True
    End Function

    Private Function _consultarIdentificadorTipoSaidaCheque(ByRef dal As ITipoSaidaChequeDAL) As Integer
        Return dal._consultarIdentificador(BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITipoSaidaChequeDAL = FabricaDeDados.FabricarTipoSaidaChequeDAL()
        Dim erros As New List(Of ExceptionValidacaoVO)
        Dim possuiErro As Boolean = False
        ' Placed after the data-layer object and error list are created, this exit skips both the
        ' checksum test and the required-code test while synchronizing.
        If Me.IcSincronizando = True Then Exit Sub

        With Me
            ' Optimistic concurrency check: for example, an object loaded with NoCheckSum 5 is
            ' rejected if the stored checksum is now 6.
            If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alteracao Then
                Dim nCheckSum As Integer = dal._obterNoCheckSum(BDados, CdSaidaCheque)
                If nCheckSum <> NoCheckSum Then
                    erros.Add(New ExceptionValidacaoVO("CdSaidaCheque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    possuiErro = True
                End If
            End If

            ' A code of 0 is treated as missing.
            If CdSaidaCheque = Nothing Then
                erros.Add(New ExceptionValidacaoVO("CdSaidaCheque", "Obrigatório"))
                possuiErro = True
            End If

            ' Errors are collected first and then thrown together in one exception whose message
            ' includes the code.
            If possuiErro = True Then
                Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Saida Cheque {0}", CdSaidaCheque.ToString), Nothing, erros)
            End If
        End With
    End Sub
End Class
