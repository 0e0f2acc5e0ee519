' Reads, inserts, updates and deletes one stored row keyed by payment code, user person,
' DtLancamento and NoLancamentoCaixaGeral, using the IPagamentoPorCaixaDAL built by
' FabricaDeDados. The setters for the five data properties mark the object dirty only when a value
' changes, and each load clears that mark. _salvar chooses insert or update from NoEdicaoObjeto or
' from the DAL existence check. Both paths run _validar, which checks the checksum on Alterar and
' requires nonzero payment and user codes. _consultarPagamentoPorLanCaixaGeral is a second loader
' that finds the row without knowing the payment code and fills that code in from the result.
Imports BriviLio.Valor.Comum


Public Class PagamentoPorCaixaBO
  Private _cdPagamento As Integer
  Private _cdPessoaUsuaria As Integer
  ''' <summary>
  ''' DateTime.MinValue means no date here: _consultar refuses it, and Limpar restores it.
  ''' </summary>
  Private _dtLancamento As DateTime
  ''' <summary>
  ''' Stored data, unlike IcSincronizando: it is loaded, copied, compared and marks the object dirty
  ''' like the keys.
  ''' </summary>
  Private _icSincronizado As Boolean
  Private _noLancamentoCaixaGeral As Integer
  '
  Private _noCheckSum As Integer
  ''' <summary>
  ''' Incluir inserts and Alterar updates with the checksum check; any other value lets _salvar ask
  ''' the DAL whether the row exists.
  ''' </summary>
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  '
  Private _BDados As BancoDeDados
  '
  Private _icFoiAtualizado As Boolean = False
  '
  Private _idConexaoCarregada As Integer
  '
  Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub
  Public Property CdPagamento As Integer
    Get
      Return Me._cdPagamento
    End Get
    Set(value As Integer)
      ' Only a real change marks the object dirty; assigning the same value leaves FoiAtualizado
      ' untouched, and each data setter below follows this pattern.
      If Me._cdPagamento <> value Then
        Me._cdPagamento = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property CdPessoaUsuaria As Integer
    Get
      Return Me._cdPessoaUsuaria
    End Get
    Set(value As Integer)
      If Me._cdPessoaUsuaria <> value Then
        Me._cdPessoaUsuaria = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property DtLancamento As DateTime
    Get
      Return Me._dtLancamento
    End Get
    Set(value As DateTime)
      ' DateTime inequality compares the full value, so a different time of day on the same date
      ' also marks the object dirty.
      If Me._dtLancamento <> value Then
        Me._dtLancamento = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property IcSincronizado As Boolean
    Get
      Return Me._icSincronizado
    End Get
    Set(value As Boolean)
      If Me._icSincronizado <> value Then
        Me._icSincronizado = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property NoLancamentoCaixaGeral As Integer
    Get
      Return Me._noLancamentoCaixaGeral
    End Get
    Set(value As Integer)
      If Me._noLancamentoCaixaGeral <> value Then
        Me._noLancamentoCaixaGeral = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' Filled only from the No_CheckSum column and carried to _validar; assigning it does not mark
  ''' the object dirty.
  ''' </summary>
  Public Property NoCheckSum As Integer
    Get
      Return Me._noCheckSum
    End Get
    Set(value As Integer)
      Me._noCheckSum = value
    End Set
  End Property
  Public Property NoEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Get
      Return Me._noEdicaoObjeto
    End Get
    Set(value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
      Me._noEdicaoObjeto = value
    End Set
  End Property
  ''' <summary>
  ''' When True, _validar returns before any check, so neither the checksum nor the required payment
  ''' and user codes are enforced.
  ''' </summary>
  Public Property IcSincronizando As Boolean
    Get
      Return Me._icSincronizando
    End Get
    Set(value As Boolean)
      Me._icSincronizando = value
    End Set
  End Property
  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property
  ''' <summary>
  ''' Writes the fields directly rather than through the setters, so the dirty flag and edit mode
  ''' keep their values.
  ''' </summary>
  Public Sub Limpar()
    Me._cdPagamento = 0
    Me._cdPessoaUsuaria = 0
    Me._dtLancamento = DateTime.MinValue
    Me._icSincronizado = False
    Me._noLancamentoCaixaGeral = 0
    '
    Me._noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return Me._icFoiAtualizado
  End Function
  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub
  Friend Sub _consultar()
    ' Throws when CdPagamento or CdPessoaUsuaria is 0, when DtLancamento is DateTime.MinValue, or
    ' when NoLancamentoCaixaGeral is 0, since Integer = Nothing compares with 0.
    If Not (Me.CdPagamento <> 0 AndAlso Me.CdPessoaUsuaria <> 0 AndAlso Me.DtLancamento <> DateTime.MinValue) OrElse (Me.NoLancamentoCaixaGeral = Nothing) Then
      Throw New System.Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o código para pesquisa")
    End If
    '
    Dim _objDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL
    Dim _dr As System.Data.Common.DbDataReader = Nothing
    Try
      With _objDAL
        _dr = ._consultar(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCaixaGeral)
        ' If no row matches, the properties keep their current values, and the dirty flag is still
        ' cleared below.
        If _dr.Read Then
          If Not _dr.Item("Cd_Pagamento") Is DBNull.Value Then
            Me.CdPagamento = _dr.Item("Cd_Pagamento")
          Else
            Me.CdPagamento = Nothing
          End If
          If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            Me.CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
          Else
            Me.CdPessoaUsuaria = Nothing
          End If
          If Not _dr.Item("Dt_Lancamento") Is DBNull.Value Then
            Me.DtLancamento = _dr.Item("Dt_Lancamento")
          Else
            ' Nothing assigned to a DateTime gives DateTime.MinValue, and assigned to the Boolean
            ' below it gives False.
            Me.DtLancamento = Nothing
          End If
          If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            Me.IcSincronizado = _dr.Item("Ic_Sincronizado")
          Else
            Me.IcSincronizado = Nothing
          End If
          If Not _dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
            Me.NoLancamentoCaixaGeral = _dr.Item("No_LancamentoCaixaGeral")
          Else
            Me.NoLancamentoCaixaGeral = Nothing
          End If
          If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
            Me.NoCheckSum = _dr.Item("No_CheckSum")
          Else
            Me.NoCheckSum = 0
          End If
        End If
        ' Cleared after loading because the setters above set it for every field that differed
        ' from the row.
        Me._icFoiAtualizado = False
      End With
    Catch ex As System.Exception
      Throw ex
    Finally
      If Not _dr Is Nothing Then
        _dr.Close()
      End If
    End Try
  End Sub
  Friend Sub _salvar()
    Try
      ' Any edit mode other than Incluir or Alterar asks the DAL whether a row with these four
      ' keys exists, then updates or inserts.
      If (Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir) Then
        Me._incluir()
      ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
        Me._alterar()
      Else
        Dim _dalPagamentoPorCaixa As BriviLio.Valor.IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
        ' Here NoEdicaoObjeto is not Alterar, so the update skips the checksum check, while the
        ' required-field checks still run.
        If _dalPagamentoPorCaixa._existe(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCaixaGeral) Then
          Me._alterar()
        Else
          Me._incluir()
        End If
      End If

    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  Friend Function _incluir() As Integer
    Try
      Dim _dalPagamentoPorCaixa As BriviLio.Valor.IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL
      Me._validar()
      ' _validar runs before the DAL call, so a missing payment or user code stops the insert.
      _dalPagamentoPorCaixa._incluir(Me.BDados, Me)

    Catch ex As System.Exception
      Throw ex
    End Try
  End Function
  Friend Function _alterar()
    '
    Try
      Me._validar()
      Dim _dalPagamentoPorCaixa As BriviLio.Valor.IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL
      ' The write happens only when the freshly loaded copy differs; because IcSincronizado is
      ' compared, a changed sync flag alone is enough.
      If Me._registroFoiAlterado() Then
        _dalPagamentoPorCaixa._alterar(Me.BDados, Me)
      End If
      '
    Catch ex As System.Exception
      Throw ex
    End Try
    '
  End Function
  Friend Sub _excluir()
    Try
      Dim _dalPagamentoPorCaixa As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
      ' Deletes by the four keys alone; the checksum is not consulted.
      _dalPagamentoPorCaixa._excluir(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCaixaGeral)

    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub
  Friend Function _registroFoiAlterado() As Boolean
    ' The copy carries all five data properties, and _consultar on it overwrites them with the
    ' stored row, leaving this object unchanged.
    Dim _clonagem As PagamentoPorCaixaBO = Me._clonarObjeto()
    _clonagem._consultar()
    Return Not Me._objetoEIgual(_clonagem)
  End Function
  Friend Function _clonarObjeto() As PagamentoPorCaixaBO
    Dim _clonagem As PagamentoPorCaixaBO = New PagamentoPorCaixaBO(Me.BDados)
    With _clonagem
      .CdPagamento = Me.CdPagamento
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .DtLancamento = Me.DtLancamento
      .IcSincronizado = Me.IcSincronizado
      .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral
      '
    End With
    Return _clonagem
  End Function
  Friend Function _objetoEIgual(PagamentoPorCaixaBO As PagamentoPorCaixaBO) As Boolean
    With PagamentoPorCaixaBO
      If Not .CdPagamento = Me.CdPagamento Then Return False
      If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
      If Not .DtLancamento = Me.DtLancamento Then Return False
      ' The only non-key field compared; the checksum is excluded.
      If Not .IcSincronizado = Me.IcSincronizado Then Return False
      If Not .NoLancamentoCaixaGeral = Me.NoLancamentoCaixaGeral Then Return False

      '
    End With
    Return True
  End Function
  Private Function _consultarIdentificadorPagamentoPorCaixa(ByRef dal As IPagamentoPorCaixaDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function
  Private Sub _validar()
    Dim _dao As IPagamentoPorCaixaDAL =
      FabricaDeDados.FabricarPagamentoPorCaixaDAL
    Dim _actErr As List(Of ExceptionValidacaoVO) =
      New List(Of ExceptionValidacaoVO)
    Dim _isErrFound As Boolean = False
    If Me.IcSincronizando = True Then
      Return
    End If
    ' checksum
    If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
      ' The stored checksum is read fresh and must equal the one loaded earlier; for example, a
      ' loaded 7 against a stored 8 adds an error.
      Dim iNoCheckSum As Integer = _dao._obterNoCheckSum(Me.BDados, Me.CdPagamento, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCaixaGeral)
      If iNoCheckSum <> Me.NoCheckSum Then
        _actErr.Add(New ExceptionValidacaoVO("CdPagamento",
                                             "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                             "Obtenha uma nova pesquisa antes de alteralo"))
        _isErrFound = True
      End If
    End If
    '
    If Me.CdPessoaUsuaria = 0 Then
      _actErr.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
      _isErrFound = True
    End If
    If Me.CdPagamento = 0 Then
      _actErr.Add(New ExceptionValidacaoVO("CdPagamento", "Obrigatório"))
      _isErrFound = True
    End If
    ' Every collected error leaves in a single ErroValidacaoException, with CdPagamento in the
    ' message.
    If _isErrFound = True Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Pagemento Por Despesas {0}", _
        Me.CdPagamento.ToString), Nothing, _actErr)
    End If
  End Sub
  Friend Function _verificarSePermiteAlteracao() As Boolean
    Dim _permite As Boolean = True
    Throw New System.Exception("Esta alteração não é permitido pois o registro esta desatualizado '" &
                               "Obtenha uma nova pesquisa antes de alteralo")
  End Function

#Region "RedeOnline"
  ''' <summary>
  ''' Loads by user, date and general cash entry number; CdPagamento need not be set beforehand,
  ''' because it is copied from the row that is read.
  ''' </summary>
  Friend Sub _consultarPagamentoPorLanCaixaGeral()
    If Me.CdPessoaUsuaria = 0 Then
      Throw New System.Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o CdPessoaUsuaria para pesquisa")
    End If
    ' DtLancamento = Nothing is a comparison with DateTime.MinValue.
    If Me.DtLancamento = Nothing Then
      Throw New System.Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o DtLancamento para pesquisa")
    End If
    If Me.NoLancamentoCaixaGeral = Nothing Then
      Throw New System.Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o NoLancamentoCaixaGeral para pesquisa")
    End If
    '
    Dim _objDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL
    Dim _dr As System.Data.Common.DbDataReader = Nothing
    Try
      With _objDAL
        ' Passes 0 where _consultar passes CdPagamento, and reads only the first row returned.
        _dr = ._consultar(Me.BDados, 0, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoCaixaGeral)
        If _dr.Read Then
          If Not _dr.Item("Cd_Pagamento") Is DBNull.Value Then
            Me.CdPagamento = _dr.Item("Cd_Pagamento")
          Else
            Me.CdPagamento = Nothing
          End If
          If Not _dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
            Me.CdPessoaUsuaria = _dr.Item("Cd_PessoaUsuaria")
          Else
            Me.CdPessoaUsuaria = Nothing
          End If
          If Not _dr.Item("Dt_Lancamento") Is DBNull.Value Then
            Me.DtLancamento = _dr.Item("Dt_Lancamento")
          Else
            Me.DtLancamento = Nothing
          End If
          If Not _dr.Item("Ic_Sincronizado") Is DBNull.Value Then
            Me.IcSincronizado = _dr.Item("Ic_Sincronizado")
          Else
            Me.IcSincronizado = Nothing
          End If
          If Not _dr.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
            Me.NoLancamentoCaixaGeral = _dr.Item("No_LancamentoCaixaGeral")
          Else
            Me.NoLancamentoCaixaGeral = Nothing
          End If
          If Not _dr.Item("No_CheckSum") Is DBNull.Value Then
            Me.NoCheckSum = _dr.Item("No_CheckSum")
          Else
            Me.NoCheckSum = 0
          End If
        End If
        ' Cleared after loading, as in _consultar, even when no row was found.
        Me._icFoiAtualizado = False
      End With
    Catch ex As System.Exception
      Throw ex
    Finally
      If Not _dr Is Nothing Then
        _dr.Close()
      End If
    End Try
  End Sub

#End Region
End Class
