' Holds one client group row (code, name, synchronized flag, checksum) and moves it between this
' object and the database through the DAL returned by FabricaDeDados.FabricarGrupoClienteDAL. The
' data setters mark the object as updated only when a value really changes, and _consultar clears
' that mark after loading. _salvar chooses insert or update from NoEdicaoObjeto, or from whether
' the code already exists when the mode is neither. Both paths run _validar first. _alterar then
' writes only when a freshly read copy, built by _clonarObjeto and _consultar, differs from this
' object.
Option Explicit On

Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class GrupoClienteBO

  Private _cdGrupoCliente As Integer
  Private _icSincronizado As Boolean
  Private _nmGrupoCliente As String
  ''' <summary>
  ''' Filled by _consultar. On an update, _validar requires it to equal the stored value. Its setter
  ''' does not mark the object as updated.
  ''' </summary>
  Private _noCheckSum As Integer
  ''' <summary>
  ''' Steers _salvar, and when set to Alterar it turns on the checksum check in _validar.
  ''' </summary>
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  ''' <summary>
  ''' When True, _validar returns at once and runs none of its checks.
  ''' </summary>
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Raised by the code, flag and name setters when a value changes, cleared at the end of
  ''' _consultar, and read by FoiAtualizado.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = False
  Private _idConexaoCarregada As Integer

  Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Public Property CdGrupoCliente() As Integer
    Get
      Return Me._cdGrupoCliente
    End Get

    Set(ByVal value As Integer)
      If (Me._cdGrupoCliente <> value) Then
        Me._cdGrupoCliente = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property IcSincronizado() As Boolean
    Get
      Return Me._icSincronizado
    End Get

    Set(ByVal value As Boolean)
      If (Me._icSincronizado <> value) Then
        Me._icSincronizado = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NmGrupoCliente() As String
    Get
      Return Me._nmGrupoCliente
    End Get

    Set(ByVal value As String)
      ' VB string comparison treats Nothing as equal to String.Empty, so assigning "" to a name
      ' that is still Nothing does not mark the object as updated.
      If (Me._nmGrupoCliente <> value) Then
        Me._nmGrupoCliente = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property NoCheckSum() As Integer
    Get
      Return Me._noCheckSum
    End Get

    Set(ByVal value As Integer)
      Me._noCheckSum = value
    End Set
  End Property

  Public Property NoEdicaoObjeto() As BriviLio.Valor.Comum.Enumerador.TipoEdicao
    Set(ByVal value As BriviLio.Valor.Comum.Enumerador.TipoEdicao)
      Me._noEdicaoObjeto = value
    End Set

    Get
      Return Me._noEdicaoObjeto
    End Get
  End Property

  Public Property IcSincronizando() As Boolean
    Get
      Return Me._icSincronizando
    End Get

    Set(ByVal value As Boolean)
      Me._icSincronizando = value
    End Set
  End Property

  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  ''' <summary>
  ''' Writes the backing fields directly, so it neither raises nor clears the updated flag.
  ''' NoEdicaoObjeto, IcSincronizando and BDados stay as they were.
  ''' </summary>
  Public Sub Limpar()

    Me._cdGrupoCliente = 0
    Me._icSincronizado = False
    Me._nmGrupoCliente = String.Empty
    Me._noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return Me._icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Friend Sub _consultar()

    If (Me.CdGrupoCliente = 0) Then
      Throw New Exception("Erro na consulta da GrupoCliente, não foi informado o código para pesquisa")
    End If

    Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()
    Dim _reader As DbDataReader = Nothing

    Try
      _reader = _dal._consultar(Me.BDados, Me.CdGrupoCliente, "")

      ' If no row matches, the fields keep their current values, yet the updated flag is still
      ' cleared below.
      If (_reader.Read()) Then

        If (_reader("Cd_GrupoCliente") IsNot DBNull.Value) Then
          Me.CdGrupoCliente = CInt(_reader("Cd_GrupoCliente"))
        Else
          Me.CdGrupoCliente = 0
        End If

        If (_reader("Ic_Sincronizado") IsNot DBNull.Value) Then
          Me.IcSincronizado = CBool(_reader("Ic_Sincronizado"))
        Else
          ' Nothing assigned to a Boolean is False, so a null column loads as not synchronized.
          Me.IcSincronizado = Nothing
        End If

        If (_reader("Nm_GrupoCliente") IsNot DBNull.Value) Then
          Me.NmGrupoCliente = CStr(_reader("Nm_GrupoCliente"))
        Else
          Me.NmGrupoCliente = String.Empty
        End If

        If (_reader("No_CheckSum") IsNot DBNull.Value) Then
          Me.NoCheckSum = CInt(_reader("No_CheckSum"))
        Else
          Me.NoCheckSum = 0
        End If
      End If

      Me._icFoiAtualizado = False
    Catch ex As Exception
      Throw ex
    Finally
      ' Closing in Finally releases the reader even when a conversion above throws.
      If (_reader IsNot Nothing) Then
        _reader.Close()
      End If
    End Try
  End Sub

  Friend Sub _salvar()

    Try
      If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluir) Then
        _incluir()
        Return
      End If

      If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
        _alterar()
        Return
      End If

      Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()

      ' Used when the mode is neither Incluir nor Alterar. For example, if code 7 is already
      ' stored the update path runs; otherwise a new row is inserted.
      If (_dal._existe(Me.BDados, Me.CdGrupoCliente) = True) Then
        _alterar()
      Else
        _incluir()
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _incluir() As Integer

    Try
      Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()

      ''Para campos identificadores	do tipo Númerico
      ''Pesquisar na nomenclatura se não esta sendo usando uma chave estrangeira.
      If (Me.CdGrupoCliente = 0) Then
        ' A zero code is replaced by the identifier the DAL supplies before validation runs. This
        ' lets the required-code check in _validar pass.
        Me.CdGrupoCliente = Me._consultarIdentificadorGrupoCliente(_dal)
      End If

      _validar()
      _dal._incluir(Me.BDados, Me)
      ' Returns the code actually written, including one assigned above.
      Return Me.CdGrupoCliente
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Function _alterar()

    Try
      _validar()
      Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()

      ' Skips the write when the stored row already matches this object.
      If (Me._registroFoiAlterado() = True) Then
        _dal._alterar(Me.BDados, Me)
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Sub _excluir()

    Try
      Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()
      _dal._excluir(Me.BDados, Me.CdGrupoCliente)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _registroFoiAlterado() As Boolean
    ' The clone keeps this key, and _consultar then overwrites its fields with the stored values.
    ' NoCheckSum is not part of the comparison. Example: a local name "B" against a stored "A"
    ' gives True. If no row is found, the clone keeps the copied values and the result is False.
    Dim _GrupoClienteBO As GrupoClienteBO = Me._clonarObjeto()
    _GrupoClienteBO._consultar()

    Return Me._objetoEIgual(_GrupoClienteBO) = False
  End Function

  Friend Function _clonarObjeto() As GrupoClienteBO
    ' Copies only code, flag and name through the setters. NoCheckSum, NoEdicaoObjeto and
    ' IcSincronizando stay at their defaults.
    Dim _GrupoClienteBO As GrupoClienteBO = New GrupoClienteBO(Me.BDados)

    With _GrupoClienteBO
      .CdGrupoCliente = Me.CdGrupoCliente
      .IcSincronizado = Me.IcSincronizado
      .NmGrupoCliente = Me.NmGrupoCliente
    End With

    Return _GrupoClienteBO
  End Function

  Friend Function _objetoEIgual(GrupoClienteBO As GrupoClienteBO) As Boolean

    With GrupoClienteBO
      If (.CdGrupoCliente <> Me.CdGrupoCliente) Then	Return False
      If (.IcSincronizado <> Me.IcSincronizado) Then	Return False
      If (.NmGrupoCliente <> Me.NmGrupoCliente) Then	Return False
    End With
    Return True
  End Function

  Private Function _consultarIdentificadorGrupoCliente(ByRef dal As IGrupoClienteDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim _dal As IGrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL()
    Dim _listaException As New List(Of ExceptionValidacaoVO)
    Dim _possuiErro As Boolean = False

    ''Não validar se estiver com o IcSincronizando ativo
    ''Pois isso será feito apartir da replicação
    If (Me.IcSincronizando = True) Then
      Exit Sub
    End If

    'Se estiver em alteração
    If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
      ' Optimistic concurrency check. For example, if the object was loaded with NoCheckSum 5 and
      ' the row now holds 6 after another save, the update is rejected until the record is read
      ' again.
      If (_dal._obterNoCheckSum(Me.BDados, Me.CdGrupoCliente) <> Me.NoCheckSum) Then
        _listaException.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        _possuiErro = True
      End If
    End If

    ' Errors are collected rather than thrown one by one, so a single ErroValidacaoException
    ' reports every failing field.
    If (Me.CdGrupoCliente = 0) Then
      _listaException.Add(New ExceptionValidacaoVO("CdGrupoCliente", "Obrigatório"))
      _possuiErro = True
    End If

    If (Me.NmGrupoCliente = String.Empty) Then
      _listaException.Add(New ExceptionValidacaoVO("NmGrupoCliente", "Obrigatório"))
      _possuiErro = True
    End If
    If (_possuiErro) Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Grupo Cliente {0}", Me.CdGrupoCliente.ToString()), Nothing, _listaException)
    End If
  End Sub

End Class
