' Reads, inserts, updates and deletes one stored row identified by five integer keys (file, batch,
' payment, user person and register number), using the IPagamentoPorCNAB240DAL built by
' FabricaDeDados. Key setters mark the object dirty only when a value actually changes, and
' _consultar loads the row from the keys and then clears that mark. _salvar chooses insert or
' update from NoEdicaoObjeto, or asks the DAL whether the row exists. Both paths run _validar
' first, and the update path also reloads a copy to decide whether to write. The checksum that
' _consultar reads must be kept on the object so that _validar accepts a later update.
Imports BriviLio.Valor.Comum

Public Class PagamentoPorCNAB240BO
  Private _conexao As System.Data.Common.DbConnection
  Private _cdArquivoCNAB240 As Integer
  Private _cdLoteArquivoCNAB240 As Integer
  Private _cdPagamento As Integer
  Private _cdPessoaUsuaria As Integer
  Private _noRegistroLoteArquivoCNAB240 As Integer
  '
  Private _noCheckSum As Integer
  ''' <summary>
  ''' Drives _salvar and _validar: Incluir inserts, Alterar updates with the checksum check, and any
  ''' other value lets the DAL existence check decide.
  ''' </summary>
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  '
  Private _icSincronizando As Boolean

  '
  Private _BDados As BancoDeDados
  '
  Private _icFoiAtualizado As Boolean = False
  '
  Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub
  Public Property CdArquivoCNAB240 As Integer
    Get
      Return Me._cdArquivoCNAB240
    End Get
    Set(value As Integer)
      ' Only a real change marks the object dirty; assigning the same value leaves FoiAtualizado
      ' as it was, and every key setter below follows this pattern.
      If Me._cdArquivoCNAB240 <> value Then
        Me._cdArquivoCNAB240 = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property CdLoteArquivoCNAB240 As Integer
    Get
      Return Me._cdLoteArquivoCNAB240
    End Get
    Set(value As Integer)
      If Me._cdLoteArquivoCNAB240 <> value Then
        Me._cdLoteArquivoCNAB240 = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  Public Property CdPagamento As Integer
    Get
      Return Me._cdPagamento
    End Get
    Set(value As Integer)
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
  Public Property NoRegistroLoteArquivoCNAB240 As Integer
    Get
      Return Me._noRegistroLoteArquivoCNAB240
    End Get
    Set(value As Integer)
      If Me._noRegistroLoteArquivoCNAB240 <> value Then
        Me._noRegistroLoteArquivoCNAB240 = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' Unlike the key properties, assigning the checksum, the edit mode or the sync flag never marks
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
  ''' When True, _validar returns at once, so the checksum comparison is skipped.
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
  ''' Writes the fields directly rather than through the setters, so the dirty flag and the edit
  ''' mode keep their values.
  ''' </summary>
  Public Sub Limpar()
    Me._cdArquivoCNAB240 = 0
    Me._cdLoteArquivoCNAB240 = 0
    Me._cdPagamento = 0
    Me._cdPessoaUsuaria = 0
    Me._noRegistroLoteArquivoCNAB240 = 0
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
    ' Integer = Nothing compares with 0, so the lookup is refused if any of the five keys is 0;
    ' for example keys 3, 1, 10, 5 and 0 throw before the DAL is called.
    If Not (Me.CdArquivoCNAB240 <> 0 AndAlso Me.CdLoteArquivoCNAB240 <> 0 AndAlso Me.CdPagamento <> 0 AndAlso Me.CdPessoaUsuaria <> 0) OrElse (Me.NoRegistroLoteArquivoCNAB240 = Nothing) Then
      Throw New System.Exception("Erro na consulta da PagamentoPorCNAB240, não foi informado o código para pesquisa")
    End If
    '
    Dim _objDAL As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL
    Dim _dr As System.Data.Common.DbDataReader = Nothing
    Try
      With _objDAL
        _dr = ._consultar(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoRegistroLoteArquivoCNAB240)
        ' If no row matches, the properties keep their current values, and the dirty flag is still
        ' cleared below.
        If _dr.Read Then
          If Not _dr.Item("Cd_ArquivoCNAB240") Is DBNull.Value Then
            Me.CdArquivoCNAB240 = _dr.Item("Cd_ArquivoCNAB240")
          Else
            ' A null column becomes 0, because Nothing assigned to an Integer gives its default
            ' value.
            Me.CdArquivoCNAB240 = Nothing
          End If
          If Not _dr.Item("Cd_LoteArquivoCNAB240") Is DBNull.Value Then
            Me.CdLoteArquivoCNAB240 = _dr.Item("Cd_LoteArquivoCNAB240")
          Else
            Me.CdLoteArquivoCNAB240 = Nothing
          End If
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
          If Not _dr.Item("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then
            Me.NoRegistroLoteArquivoCNAB240 = _dr.Item("No_RegistroLoteArquivoCNAB240")
          Else
            Me.NoRegistroLoteArquivoCNAB240 = Nothing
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
      ' The reader is closed whether the read succeeded or threw.
      If Not _dr Is Nothing Then
        _dr.Close()
      End If
    End Try
  End Sub
  Friend Sub _salvar()
    Try
      ' Any edit mode other than Incluir or Alterar asks the DAL whether a row with these five
      ' keys exists, then updates or inserts accordingly.
      If (Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Incluir) Then
        Me._incluir()
      ElseIf Me.NoEdicaoObjeto = BriviLio.Valor.Comum.Enumerador.TipoEdicao.Alterar Then
        Me._alterar()
      Else
        Dim _dalPagamentoPorCNAB240 As BriviLio.Valor.IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
        ' On this path NoEdicaoObjeto is not Alterar, so _validar skips the checksum comparison
        ' for the update.
        If _dalPagamentoPorCNAB240._existe(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoRegistroLoteArquivoCNAB240) Then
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
      Dim _dalPagamentoPorCNAB240 As BriviLio.Valor.IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL
      Me._validar()
      ' Validation runs before the DAL call, so a validation error stops the insert; the DAL
      ' receives the whole object.
      _dalPagamentoPorCNAB240._incluir(Me.BDados, Me)

    Catch ex As System.Exception
      Throw ex
    End Try
  End Function
  Friend Function _alterar()
    '
    Try
      Me._validar()
      Dim _dalPagamentoPorCNAB240 As BriviLio.Valor.IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL
      ' The write is skipped when a copy freshly loaded from the database matches this object's
      ' compared fields.
      If Me._registroFoiAlterado() Then
        _dalPagamentoPorCNAB240._alterar(Me.BDados, Me)
      End If
      '
    Catch ex As System.Exception
      Throw ex
    End Try
    '
  End Function
  Friend Sub _excluir()
    Try
      Dim _dalPagamentoPorCNAB240 As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
      ' Deletes by the five keys alone; the checksum is not consulted.
      _dalPagamentoPorCNAB240._excluir(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoRegistroLoteArquivoCNAB240)

    Catch ex As System.Exception
      Throw ex
    End Try
  End Sub
  Friend Function _registroFoiAlterado() As Boolean
    ' The copy carries only the keys, so running _consultar on it loads the stored row without
    ' changing this object.
    Dim _clonagem As PagamentoPorCNAB240BO = Me._clonarObjeto()
    _clonagem._consultar()
    Return Not Me._objetoEIgual(_clonagem)
  End Function
  Friend Function _clonarObjeto() As PagamentoPorCNAB240BO
    Dim _clonagem As PagamentoPorCNAB240BO = New PagamentoPorCNAB240BO(Me.BDados)
    With _clonagem
      .CdArquivoCNAB240 = Me.CdArquivoCNAB240
      .CdLoteArquivoCNAB240 = Me.CdLoteArquivoCNAB240
      .CdPagamento = Me.CdPagamento
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .NoRegistroLoteArquivoCNAB240 = Me.NoRegistroLoteArquivoCNAB240
      '
    End With
    Return _clonagem
  End Function
  ''' <summary>
  ''' Compares the five key properties only; the checksum takes no part.
  ''' </summary>
  Friend Function _objetoEIgual(PagamentoPorCNAB240BO As PagamentoPorCNAB240BO) As Boolean
    With PagamentoPorCNAB240BO
      If Not .CdArquivoCNAB240 = Me.CdArquivoCNAB240 Then Return False
      If Not .CdLoteArquivoCNAB240 = Me.CdLoteArquivoCNAB240 Then Return False
      If Not .CdPagamento = Me.CdPagamento Then Return False
      If Not .CdPessoaUsuaria = Me.CdPessoaUsuaria Then Return False
      If Not .NoRegistroLoteArquivoCNAB240 = Me.NoRegistroLoteArquivoCNAB240 Then Return False

      '
    End With
    Return True
  End Function
  Private Function _consultarIdentificadorPagamentoPorCNAB240(ByRef dal As IPagamentoPorCNAB240DAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function
  Private Sub _validar()
    Dim _dao As IPagamentoPorCNAB240DAL =
      FabricaDeDados.FabricarPagamentoPorCNAB240DAL
    Dim _actErr As List(Of ExceptionValidacaoVO) =
      New List(Of ExceptionValidacaoVO)
    Dim _isErrFound As Boolean = False
    If Me.IcSincronizando = True Then
      Return
    End If
    ' checksum
    If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
      ' The stored checksum is read fresh and must equal the one loaded by _consultar; for
      ' example, if 7 was loaded and the table now holds 8, an error is added.
      Dim iNoCheckSum As Integer = _dao._obterNoCheckSum(Me.BDados, Me.CdArquivoCNAB240, Me.CdLoteArquivoCNAB240, Me.CdPagamento, Me.CdPessoaUsuaria, Me.NoRegistroLoteArquivoCNAB240)
      If iNoCheckSum <> Me.NoCheckSum Then
        _actErr.Add(New ExceptionValidacaoVO("CdPagamentoPorCNAB240",
                                             "Esta alteração não é permitido pois o registro esta desatualizado '" &
                                             "Obtenha uma nova pesquisa antes de alteralo'"))
        _isErrFound = True
      End If
    End If
    '
    If _isErrFound = True Then
      ' All collected errors leave together in one ErroValidacaoException, with CdPagamento in the
      ' message.
      Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", _
        Me.CdPagamento.ToString), Nothing, _actErr)
    End If
  End Sub
End Class
