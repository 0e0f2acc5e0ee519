''' <summary>
''' Holds one hours-bank entry (time-bank ledger row), identified by the composite key of employee,
''' user person, entry date and entry number, and moves it to and from storage through the
''' data-access object built by FabricaDeDados. _consultar fills the properties from the first
''' matching row and then clears the change flag. _salvar sends the object to _incluir or _alterar
''' according to NoEdicaoObjeto, or by checking whether the key already exists when neither mode is
''' set. Both write paths run _validar first. _alterar reloads a copy from the database and writes
''' only when some field differs.
''' </summary>
Public Class LanBancoHorasBO

#Region "Propriedades"

  Private _cdFuncionario As Int32
  ''' <summary>
  ''' Each of the ten data properties follows the same setter rule: the backing field and
  ''' _icFoiAtualizado change only when the new value differs, so assigning the current value leaves
  ''' the object unmarked.
  ''' </summary>
  Public Property CdFuncionario() As Int32
    Get
      Return _cdFuncionario
    End Get
    Set(value As Int32)
      If _cdFuncionario <> value Then
        _cdFuncionario = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _cdPessoaUsuaria As Int32
  Public Property CdPessoaUsuaria() As Int32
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

  Private _dtLancamento As Date
  Public Property DtLancamento() As Date
    Get
      Return _dtLancamento
    End Get
    Set(value As Date)
      If _dtLancamento <> value Then
        _dtLancamento = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _flDigitado As Boolean
  Public Property FlDigitado() As Boolean
    Get
      Return _flDigitado
    End Get
    Set(value As Boolean)
      If _flDigitado <> value Then
        _flDigitado = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _icSincronizado As Boolean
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

  Private _nmHistorico As String
  Public Property NmHistorico() As String
    Get
      Return _nmHistorico
    End Get
    Set(value As String)
      If _nmHistorico <> value Then
        _nmHistorico = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _noLancamentoBancoHoras As Int32
  Public Property NoLancamentoBancoHoras() As Int32
    Get
      Return _noLancamentoBancoHoras
    End Get
    Set(value As Int32)
      If _noLancamentoBancoHoras <> value Then
        _noLancamentoBancoHoras = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _qtMinutos As Int32
  Public Property QtMinutos() As Int32
    Get
      Return _qtMinutos
    End Get
    Set(value As Int32)
      If _qtMinutos <> value Then
        _qtMinutos = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _qtSaldo As Int32
  Public Property QtSaldo() As Int32
    Get
      Return _qtSaldo
    End Get
    Set(value As Int32)
      If _qtSaldo <> value Then
        _qtSaldo = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  Private _tpLancamento As Byte
  Public Property TpLancamento() As Byte
    Get
      Return _tpLancamento
    End Get
    Set(value As Byte)
      If _tpLancamento <> value Then
        _tpLancamento = value
        _icFoiAtualizado = True
      End If
    End Set
  End Property

  ''' <summary>
  ''' Row version read by _consultar; in Alterar mode _validar compares it with the value stored now
  ''' to reject edits based on stale data.
  ''' </summary>
  Public Property NoCheckSum() As Int32

  ''' <summary>
  ''' Chooses the branch in _salvar and turns on the checksum check in _validar.
  ''' </summary>
  Public Property NoEdicaoObjeto() As Comum.Enumerador.TipoEdicao

  ''' <summary>
  ''' When True, _validar returns at once, so neither the checksum nor the required-key checks run.
  ''' </summary>
  Public Property IcSincronizando() As Boolean

  ''' <summary>
  ''' Connection handed to every DAL call; set by the constructor or replaced later through
  ''' DefinirBDados.
  ''' </summary>
  Private _BDados As BancoDeDados
  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

#End Region

#Region "Construtor"

  ''' <summary>
  ''' Starts False; the property setters set it, and only _consultar clears it after loading.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = False
  Friend Sub New(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

#End Region

#Region "MÉTODOS PÚBLICOS"

  ''' <summary>
  ''' Writes the backing fields directly instead of the setters, so clearing does not mark the
  ''' object as updated. NoEdicaoObjeto, IcSincronizando and BDados keep their values.
  ''' </summary>
  Public Sub Limpar()
    _cdFuncionario = 0
    _cdPessoaUsuaria = 0
    _dtLancamento = Nothing
    _flDigitado = Nothing
    _icSincronizado = Nothing
    _nmHistorico = String.Empty
    _noLancamentoBancoHoras = 0
    _qtMinutos = Nothing
    _qtSaldo = Nothing
    _tpLancamento = Nothing
    ' _noCheckSum is the implicit backing field of the NoCheckSum auto-property, since VB names
    ' are case-insensitive.
    _noCheckSum = Nothing
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    _BDados = BDados
  End Sub

#End Region

#Region "Métodos CRUD"

  Private _idConexaoCarregada As Integer
  Friend Sub _consultar()
    ' All four key parts must be set; an unset date is the default Date value, which counts as
    ' missing here.
    If Me.CdFuncionario = 0 OrElse _
       Me.CdPessoaUsuaria = 0 OrElse _
       Me.DtLancamento = Nothing OrElse _
    Me.NoLancamentoBancoHoras = 0 Then
      Throw New Exception("Erro na consulta da LanBancoHoras, não foi informado o código para pesquisa")
    End If

    Dim _exLanBancoHorasDAL As ILanBancoHorasDAL
    Dim drLanBancoHoras As System.Data.Common.DbDataReader = Nothing

    _exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
    Try
      drLanBancoHoras = _exLanBancoHorasDAL._consultar(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoBancoHoras)

      ' Only the first row is read. If nothing matches, the properties keep the values they had,
      ' including the key used for the search.
      If drLanBancoHoras.Read() Then
        ' A DBNull value type becomes its default (0, False or the default Date). Nm_Historico
        ' becomes an empty string and No_CheckSum becomes 0.
        If Not (drLanBancoHoras("Cd_Funcionario") Is System.DBNull.Value) Then
          Me.CdFuncionario = CInt(drLanBancoHoras("Cd_Funcionario"))
        Else
          Me.CdFuncionario = Nothing
        End If

        If Not (drLanBancoHoras("Cd_PessoaUsuaria") Is System.DBNull.Value) Then
          Me.CdPessoaUsuaria = CInt(drLanBancoHoras("Cd_PessoaUsuaria"))
        Else
          Me.CdPessoaUsuaria = Nothing
        End If

        If Not (drLanBancoHoras("Dt_Lancamento") Is System.DBNull.Value) Then
          Me.DtLancamento = CDate(drLanBancoHoras("Dt_Lancamento"))
        Else
          Me.DtLancamento = Nothing
        End If

        If Not (drLanBancoHoras("Fl_Digitado") Is System.DBNull.Value) Then
          Me.FlDigitado = CBool(drLanBancoHoras("Fl_Digitado"))
        Else
          Me.FlDigitado = Nothing
        End If

        If Not (drLanBancoHoras("Ic_Sincronizado") Is System.DBNull.Value) Then
          Me.IcSincronizado = CBool(drLanBancoHoras("Ic_Sincronizado"))
        Else
          Me.IcSincronizado = Nothing
        End If

        If Not (drLanBancoHoras("Nm_Historico") Is System.DBNull.Value) Then
          Me.NmHistorico = CStr(drLanBancoHoras("Nm_Historico"))
        Else
          Me.NmHistorico = String.Empty
        End If

        If Not (drLanBancoHoras("No_LancamentoBancoHoras") Is System.DBNull.Value) Then
          Me.NoLancamentoBancoHoras = CInt(drLanBancoHoras("No_LancamentoBancoHoras"))
        Else
          Me.NoLancamentoBancoHoras = Nothing
        End If

        If Not (drLanBancoHoras("Qt_Minutos") Is System.DBNull.Value) Then
          Me.QtMinutos = CInt(drLanBancoHoras("Qt_Minutos"))
        Else
          Me.QtMinutos = Nothing
        End If

        If Not (drLanBancoHoras("Qt_Saldo") Is System.DBNull.Value) Then
          Me.QtSaldo = CInt(drLanBancoHoras("Qt_Saldo"))
        Else
          Me.QtSaldo = Nothing
        End If

        If Not (drLanBancoHoras("Tp_Lancamento") Is System.DBNull.Value) Then
          Me.TpLancamento = CByte(drLanBancoHoras("Tp_Lancamento"))
        Else
          Me.TpLancamento = Nothing
        End If

        If Not (drLanBancoHoras("No_CheckSum") Is System.DBNull.Value) Then
          Me.NoCheckSum = CInt(drLanBancoHoras("No_CheckSum"))
        Else
          Me.NoCheckSum = 0
        End If

      End If

      ' Runs whether or not a row was found, and undoes the marking done by the setters above, so
      ' the loaded state counts as unchanged.
      _icFoiAtualizado = False

    Catch ex As Exception
      Throw ex
    Finally
      ' The reader may still be Nothing if the DAL call threw, so it is closed only when it was
      ' obtained.
      If drLanBancoHoras IsNot Nothing Then
        drLanBancoHoras.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()
    Try
      ' An explicit mode skips the existence query. Only other modes fall through to the key
      ' lookup below.
      If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir) Then
        _incluir()
        Return
      ElseIf (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
        _alterar()
        Return
      End If

      Dim exLanBancoHorasDAL As ILanBancoHorasDAL
      Dim existe As Boolean

      exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
      existe = exLanBancoHorasDAL._existe(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoBancoHoras)

      If existe Then
        _alterar()
      Else
        _incluir()
      End If

    Catch ex As Exception
      Throw ex
    End Try

  End Sub

  Friend Function _incluir() As Int32
    Try
      Dim exLanBancoHorasDAL As ILanBancoHorasDAL

      exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
      ' Validation runs before the insert, so a validation error stops the write with nothing sent
      ' to the DAL.
      _validar()

      exLanBancoHorasDAL._incluir(Me.BDados, Me)

    Catch ex As Exception
      Throw ex
    End Try

  End Function

  Friend Function _alterar()
    Try
      ' Validation comes first, so a stale checksum or a missing key throws even when no field
      ' differs from the stored row.
      _validar()

      Dim exLanBancoHorasDAL As ILanBancoHorasDAL
      exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL()

      ' Skips the update when the database row already holds the same ten field values, which
      ' avoids a write that would change nothing.
      If Not _registroFoiAlterado() Then Exit Function
      exLanBancoHorasDAL._alterar(Me.BDados, Me)

    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Sub _excluir()
    Try
      Dim exLanBancoHorasDAL As ILanBancoHorasDAL
      exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL

      exLanBancoHorasDAL._excluir(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoBancoHoras)

    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' Returns True when the stored row differs from this object. The clone carries the same key, so
  ''' _consultar reloads that row into it. When no row matches, the clone keeps the copied values
  ''' and the result is False.
  ''' </summary>
  Friend Function _registroFoiAlterado() As Boolean
    Dim virtual As Boolean
    Dim lanBancoHorasAtualNoBanco As LanBancoHorasBO

    lanBancoHorasAtualNoBanco = Me._clonarObjeto()
    lanBancoHorasAtualNoBanco._consultar()

    virtual = Not Me._objetoEIgual(lanBancoHorasAtualNoBanco)

    Return virtual
  End Function

  Friend Function _clonarObjeto() As LanBancoHorasBO
    ' The copy shares BDados and gets the key and data fields through the setters. NoCheckSum,
    ' NoEdicaoObjeto and IcSincronizando are not copied.
    Dim lanBancoHoras As New LanBancoHorasBO(Me.BDados)

    With lanBancoHoras
      .CdFuncionario = Me.CdFuncionario
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .DtLancamento = Me.DtLancamento
      .FlDigitado = Me.FlDigitado
      .IcSincronizado = Me.IcSincronizado
      .NmHistorico = Me.NmHistorico
      .NoLancamentoBancoHoras = Me.NoLancamentoBancoHoras
      .QtMinutos = Me.QtMinutos
      .QtSaldo = Me.QtSaldo
      .TpLancamento = Me.TpLancamento

    End With
    Return lanBancoHoras
  End Function

#End Region

#Region "MÉTODOS PRIVADOS"

  ''' <summary>
  ''' Compares the ten data and key fields one by one and stops at the first mismatch. NoCheckSum is
  ''' not part of the comparison.
  ''' </summary>
  Friend Function _objetoEIgual(ByVal LanBancoHorasBO As LanBancoHorasBO) As Boolean
    With LanBancoHorasBO
      If Not .CdFuncionario = CdFuncionario Then Return False
      If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
      If Not .DtLancamento = DtLancamento Then Return False
      If Not .FlDigitado = FlDigitado Then Return False
      If Not .IcSincronizado = IcSincronizado Then Return False
      ' VB string equality treats Nothing and an empty string as equal, so a null history and an
      ' empty one compare the same.
      If Not .NmHistorico = NmHistorico Then Return False
      If Not .NoLancamentoBancoHoras = NoLancamentoBancoHoras Then Return False
      If Not .QtMinutos = QtMinutos Then Return False
      If Not .QtSaldo = QtSaldo Then Return False
      If Not .TpLancamento = TpLancamento Then Return False

    End With
    Return True
  End Function

  Private Function _consultarIdentificadorLanBancoHoras(ByRef dal As ILanBancoHorasDAL) As Int32
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim exLanBancoHorasDAL As ILanBancoHorasDAL
    exLanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
    Dim valid As New List(Of ExceptionValidacaoVO)
    Dim flTeveErro As Boolean = False
    If Me.IcSincronizando Then Exit Sub
    Dim noCheckSumLanBancoHoras As Int32
    ' This is an optimistic concurrency check. For example, if the object was loaded with checksum
    ' 5 and the stored row now reports 6, the edit is rejected.
    If Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar Then
      noCheckSumLanBancoHoras = exLanBancoHorasDAL._obterNoCheckSum(Me.BDados, Me.CdFuncionario, Me.CdPessoaUsuaria, Me.DtLancamento, Me.NoLancamentoBancoHoras)
      If Not noCheckSumLanBancoHoras = NoCheckSum Then
        valid.Add(New ExceptionValidacaoVO("NoLancamentoBancoHoras", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        flTeveErro = True
      End If
    End If

    If Me.CdPessoaUsuaria = 0 Then
      valid.Add(New ExceptionValidacaoVO("CdPessoaUsuaria", "Obrigatório"))
      flTeveErro = True
    End If
    If Me.NoLancamentoBancoHoras = 0 Then
      valid.Add(New ExceptionValidacaoVO("NoLancamentoBancoHoras", "Obrigatório"))
      flTeveErro = True
    End If
    If Me.CdFuncionario = 0 Then
      valid.Add(New ExceptionValidacaoVO("CdFuncionario", "Obrigatório"))
      flTeveErro = True
    End If
    If Me.DtLancamento = Nothing Then
      valid.Add(New ExceptionValidacaoVO("DtLancamento", "Obrigatório"))
      flTeveErro = True
    End If

    ' All failures are collected first and then thrown together in one exception carrying the
    ' list, so the caller sees every missing field at once.
    If flTeveErro Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da cidade {0}", Me.NoLancamentoBancoHoras.ToString()), Nothing, valid)
    End If
  End Sub

#End Region

End Class
