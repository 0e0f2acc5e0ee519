' Holds one record's six data values plus a checksum, tracks whether any data value changed, and
' passes all reads and writes through a DAL built by FabricaDeDados with BDados as context.
' _consultar loads the stored row and clears the change flag. _salvar picks insert or update from
' NoEdicaoObjeto, or asks the DAL whether the row exists when the mode is neither. Updates first
' run _validar, which checks the checksum, and then write only if the stored row differs from the
' current values. Every DAL call needs BDados, set through the constructor or DefinirBDados.
Imports BriviLio.Valor.Comum.Enumerador
Public Class BicosComQuebraContinuidadeEncerrantesBO
  Private _cdBico As Integer
  Private _cdPessoaUsuaria As Integer
  Private _noEncerranteFinal As Decimal
  Private _noEncerranteInicial As Decimal
  Private _noSequenciaDeEncerrante As Integer
  Private _qtVenda As Decimal

  Private _noCheckSum As Integer
  Private _noEdicaoObjeto As TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Assigning Nothing to a Boolean gives False. Only the six data property setters set this to
  ''' True; NoCheckSum, NoEdicaoObjeto and IcSincronizando leave it alone.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = Nothing
  Private _idConexaoCarregada As Integer

  ''' <summary>
  ''' Friend, so only code in the same assembly can create instances; the connection context passed
  ''' here is what every DAL call receives.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

  Public Property CdBico As Integer
    Get
      Return _cdBico
    End Get
    Set(value As Integer)
      ' The flag is raised only on a real change, so assigning the current value again leaves
      ' FoiAtualizado unchanged. The other five data setters follow the same rule.
      If _cdBico <> value Then
        _cdBico = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property CdPessoaUsuaria As Integer
    Get
      Return _cdPessoaUsuaria
    End Get
    Set(value As Integer)
      If _cdPessoaUsuaria <> value Then
        _cdPessoaUsuaria = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoEncerranteFinal As Decimal
    Get
      Return _noEncerranteFinal
    End Get
    Set(value As Decimal)
      If _noEncerranteFinal <> value Then
        _noEncerranteFinal = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoEncerranteInicial As Decimal
    Get
      Return _noEncerranteInicial
    End Get
    Set(value As Decimal)
      If _noEncerranteInicial <> value Then
        _noEncerranteInicial = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoSequenciaDeEncerrante As Integer
    Get
      Return _noSequenciaDeEncerrante
    End Get
    Set(value As Integer)
      If _noSequenciaDeEncerrante <> value Then
        _noSequenciaDeEncerrante = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property QtVenda As Decimal
    Get
      Return _qtVenda
    End Get
    Set(value As Decimal)
      If _qtVenda <> value Then
        _qtVenda = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Not part of change tracking or the _objetoEIgual comparison; _validar compares it with the
  ''' stored checksum during an Alteracao.
  ''' </summary>
  Public Property NoCheckSum As Integer
    Get
      Return _noCheckSum
    End Get
    Set(value As Integer)
      _noCheckSum = value
    End Set
  End Property

  Public Property NoEdicaoObjeto As TipoEdicao
    Get
      Return _noEdicaoObjeto
    End Get
    Set(value As TipoEdicao)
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

  ''' <summary>
  ''' Writes the backing fields directly, so the fields go to 0 without touching the change flag,
  ''' the edit mode, IcSincronizando or BDados.
  ''' </summary>
  Public Sub Limpar()
    _cdBico = Nothing
    _cdPessoaUsuaria = Nothing
    _noEncerranteFinal = Nothing
    _noEncerranteInicial = Nothing
    _noSequenciaDeEncerrante = Nothing
    _qtVenda = Nothing

    _noCheckSum = Nothing
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

  ''' <summary>
  ''' The DAL gets only BDados, not any field of this object, to pick the row. Only the first row is
  ''' read. If there is none, the fields keep their values, but the change flag is still cleared.
  ''' </summary>
  Friend Sub _consultar()
    Dim DAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
    Dim dr As System.Data.Common.DbDataReader = Nothing
    Try

      dr = DAL._consultar(BDados)

      If dr.Read Then
        ' A DBNull column becomes Nothing, which for these numeric properties is 0, so a NULL and
        ' a stored zero look the same afterwards.
        If dr("Cd_Bico") IsNot DBNull.Value Then
          CdBico = dr("Cd_Bico")
        Else
          CdBico = Nothing
        End If
        If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
          CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          CdPessoaUsuaria = Nothing
        End If
        If dr("No_EncerranteFinal") IsNot DBNull.Value Then
          NoEncerranteFinal = dr("No_EncerranteFinal")
        Else
          NoEncerranteFinal = Nothing
        End If
        If dr("No_EncerranteInicial") IsNot DBNull.Value Then
          NoEncerranteInicial = dr("No_EncerranteInicial")
        Else
          NoEncerranteInicial = Nothing
        End If
        If dr("No_SequenciaDeEncerrante") IsNot DBNull.Value Then
          NoSequenciaDeEncerrante = dr("No_SequenciaDeEncerrante")
        Else
          NoSequenciaDeEncerrante = Nothing
        End If
        If dr("Qt_Venda") IsNot DBNull.Value Then
          QtVenda = dr("Qt_Venda")
        Else
          QtVenda = Nothing
        End If
        If dr("No_CheckSum") IsNot DBNull.Value Then
          NoCheckSum = dr("No_CheckSum")
        Else
          NoCheckSum = Nothing
        End If
      End If
      ' The setters above raise the flag while loading, so it is reset here to mark the loaded
      ' state as unchanged.
      _icFoiAtualizado = False
    Catch ex As Exception
      Throw ex
    Finally
      ' The reader is closed on success and on failure; it stays Nothing if DAL._consultar threw.
      If dr IsNot Nothing Then
        dr.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()
    Try
      ' An explicit edit mode skips the existence query.
      If NoEdicaoObjeto = TipoEdicao.Inclusao Then
        _incluir()
      ElseIf NoEdicaoObjeto = TipoEdicao.Alteracao Then
        _alterar()
      Else
        Dim DAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
        ' Any other mode decides by asking the DAL whether the row exists. _validar's checksum
        ' check applies only in Alteracao mode, so it does not run on this path.
        If DAL._existe(BDados) Then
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
      Dim DAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
      ' Validation runs before the insert so that a failure leaves the store untouched.
      Call _validar()
      DAL._incluir(BDados, Me)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Function _alterar()
    Try
      ' Validation comes before the comparison read, so a stale checksum raises
      ' ErroValidacaoException even if nothing would be written.
      _validar()
      Dim DAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
      ' Skips the write when the stored row already matches, e.g. stored QtVenda 10 and current 10
      ' with all else equal.
      If _registroFoiAlterado() Then
        DAL._alterar(BDados, Me)
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Sub _excluir()
    Try
      Dim DAL As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
      DAL._excluir(BDados)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' The clone carries the current values and the same BDados. _consultar then overwrites them with
  ''' the stored row, and the two are compared. For example, stored QtVenda 10 against current 12
  ''' makes _objetoEIgual False, so this returns True.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean
    Dim BicosComQuebraContinuidadeEncerrantesBO_TEMP As BicosComQuebraContinuidadeEncerrantesBO = _clonarObjeto()
    BicosComQuebraContinuidadeEncerrantesBO_TEMP._consultar()
    Return Not _objetoEIgual(BicosComQuebraContinuidadeEncerrantesBO_TEMP)
  End Function

  Friend Function _clonarObjeto() As BicosComQuebraContinuidadeEncerrantesBO
    ' The clone shares this object's BDados reference; NoCheckSum, edit mode and IcSincronizando
    ' are not copied.
    Dim BicosComQuebraContinuidadeEncerrantesBO_CLONE As New BicosComQuebraContinuidadeEncerrantesBO(BDados)
    With BicosComQuebraContinuidadeEncerrantesBO_CLONE
      .CdBico = CdBico
      .CdPessoaUsuaria = CdPessoaUsuaria
      .NoEncerranteFinal = NoEncerranteFinal
      .NoEncerranteInicial = NoEncerranteInicial
      .NoSequenciaDeEncerrante = NoSequenciaDeEncerrante
      .QtVenda = QtVenda
    End With
    Return BicosComQuebraContinuidadeEncerrantesBO_CLONE
  End Function

  ''' <summary>
  ''' Compares only the six data values and stops at the first difference; the checksum is left out,
  ''' so a checksum-only difference counts as equal.
  ''' </summary>
  Friend Function _objetoEIgual(BicosComQuebraContinuidadeEncerrantesBO As BicosComQuebraContinuidadeEncerrantesBO) As Boolean
    With BicosComQuebraContinuidadeEncerrantesBO
      If Not .CdBico = CdBico Then Return False
      If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
      If Not .NoEncerranteFinal = NoEncerranteFinal Then Return False
      If Not .NoEncerranteInicial = NoEncerranteInicial Then Return False
      If Not .NoSequenciaDeEncerrante = NoSequenciaDeEncerrante Then Return False
      If Not .QtVenda = QtVenda Then Return False

      Return True
    End With
  End Function

  Private Function _consultarIdentificadorBicosComQuebraContinuidadeEncerrantes(ByRef dal As IBicosComQuebraContinuidadeEncerrantesDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim Dal As IBicosComQuebraContinuidadeEncerrantesDAL = FabricaDeDados.FabricarBicosComQuebraContinuidadeEncerrantesDAL()
    Dim ListExpetionValidacaoVO As New List(Of ExceptionValidacaoVO)
    Dim icTemError As Boolean = False
    ' While synchronising, all validation is skipped, including the checksum check.
    If IcSincronizando Then
      Exit Sub
    End If
    If NoEdicaoObjeto = TipoEdicao.Alteracao Then

      ' Re-reads the stored checksum; if the loaded value was 5 and the store now holds 6, the
      ' record is stale and an error entry is added.
      Dim NoCheckSumTEMP As Integer = Dal._obterNoCheckSum(Me.BDados)

      If Not NoCheckSumTEMP = NoCheckSum Then
        ListExpetionValidacaoVO.Add(New ExceptionValidacaoVO("Bicos Com Quebra ContinuidadeEncerrantes", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        icTemError = True
      End If
    End If

    ' Messages are collected in the list first and then thrown together in one
    ' ErroValidacaoException.
    If icTemError Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Bicos Com Quebra Continuidade Encerrantes"), Nothing, ListExpetionValidacaoVO)
    End If

  End Sub

End Class
