' Holds one receivable-account group row (code, name, synchronized flag, checksum) and moves it to
' and from the database through the DAL given by FabricaDeDados.FabricarGrupoContaAReceberDAL. The
' data setters mark the object as updated only on a real change, and _consultar clears that mark
' after loading. _salvar routes to _incluir or _alterar by NoEdicaoObjeto, or by whether the code
' already exists. Both paths validate first. _alterar writes only when a freshly read copy differs
' from this object.
Option Explicit On

Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class GrupoContaAReceberBO

  Private _cdGrupoContaAReceber As Integer
  Private _icSincronizado As Boolean
  Private _nmGrupoContaAReceber As String
  ''' <summary>
  ''' Filled by _consultar. On an update, _validar requires it to equal the stored value. Its setter
  ''' leaves the updated flag alone.
  ''' </summary>
  Private _noCheckSum As Integer
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  ''' <summary>
  ''' When True, _validar skips every check.
  ''' </summary>
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  Private _icFoiAtualizado As Boolean = False
  Private _idConexaoCarregada As Integer

  Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Public Property CdGrupoContaAReceber() As Integer
    Get
      Return Me._cdGrupoContaAReceber
    End Get

    Set(ByVal value As Integer)
      If (Me._cdGrupoContaAReceber <> value) Then
        Me._cdGrupoContaAReceber = value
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

  Public Property NmGrupoContaAReceber() As String
    Get
      Return Me._nmGrupoContaAReceber
    End Get

    Set(ByVal value As String)
      ' Nothing and "" compare equal in VB, so switching between them does not mark the object as
      ' updated.
      If (Me._nmGrupoContaAReceber <> value) Then
        Me._nmGrupoContaAReceber = value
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
  ''' Resets the data fields without touching the updated flag, the edit mode or the database
  ''' reference.
  ''' </summary>
  Public Sub Limpar()

    Me._cdGrupoContaAReceber = 0
    Me._icSincronizado = False
    Me._nmGrupoContaAReceber = String.Empty
    Me._noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return Me._icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Friend Sub _consultar()

    ' A zero code counts as no key, so the lookup is refused before any DAL call.
    If (Me.CdGrupoContaAReceber = 0) Then
      Throw New Exception("Erro na consulta da GrupoContaAReceber, não foi informado o código para pesquisa")
    End If

    Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()
    Dim _reader As DbDataReader = Nothing

    Try
      _reader = _dal._consultar(Me.BDados, Me.CdGrupoContaAReceber)

      ' With no matching row nothing is overwritten, though the updated flag is still cleared
      ' below.
      If (_reader.Read()) Then

        If (_reader("Cd_GrupoContaAReceber") IsNot DBNull.Value) Then
          Me.CdGrupoContaAReceber = CInt(_reader("Cd_GrupoContaAReceber"))
        Else
          Me.CdGrupoContaAReceber = 0
        End If

        If (_reader("Ic_Sincronizado") IsNot DBNull.Value) Then
          Me.IcSincronizado = CBool(_reader("Ic_Sincronizado"))
        Else
          ' Assigning Nothing to a Boolean stores False.
          Me.IcSincronizado = Nothing
        End If

        If (_reader("Nm_GrupoContaAReceber") IsNot DBNull.Value) Then
          Me.NmGrupoContaAReceber = CStr(_reader("Nm_GrupoContaAReceber"))
        Else
          Me.NmGrupoContaAReceber = String.Empty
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

      Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()

      ' Example: when the mode is neither Incluir nor Alterar and code 12 is already stored, the
      ' update path runs.
      If (_dal._existe(Me.BDados, Me.CdGrupoContaAReceber) = True) Then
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
      Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()

      ' No identifier is assigned here, so CdGrupoContaAReceber must already be non-zero or
      ' _validar throws.
      _validar()
      _dal._incluir(Me.BDados, Me)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Function _alterar()

    Try
      _validar()
      Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()

      ' Compares against the stored row and skips the write when they match.
      If (Me._registroFoiAlterado() = True) Then
        _dal._alterar(Me.BDados, Me)
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Sub _excluir()

    Try
      Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()
      _dal._excluir(Me.BDados, Me.CdGrupoContaAReceber)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _registroFoiAlterado() As Boolean
    ' The clone keeps this code, and its _consultar call replaces the copied values with the
    ' stored ones. The comparison then covers code, flag and name, not NoCheckSum. If no row is
    ' found, the copies stay equal and no write happens.
    Dim _GrupoContaAReceberBO As GrupoContaAReceberBO = Me._clonarObjeto()
    _GrupoContaAReceberBO._consultar()

    Return Me._objetoEIgual(_GrupoContaAReceberBO) = False
  End Function

  Friend Function _clonarObjeto() As GrupoContaAReceberBO
    ' Only code, flag and name are copied, through the setters.
    Dim _GrupoContaAReceberBO As GrupoContaAReceberBO = New GrupoContaAReceberBO(Me.BDados)

    With _GrupoContaAReceberBO
      .CdGrupoContaAReceber = Me.CdGrupoContaAReceber
      .IcSincronizado = Me.IcSincronizado
      .NmGrupoContaAReceber = Me.NmGrupoContaAReceber
    End With

    Return _GrupoContaAReceberBO
  End Function

  Friend Function _objetoEIgual(GrupoContaAReceberBO As GrupoContaAReceberBO) As Boolean

    With GrupoContaAReceberBO
      If (.CdGrupoContaAReceber <> Me.CdGrupoContaAReceber) Then	Return False
      If (.IcSincronizado <> Me.IcSincronizado) Then	Return False
      If (.NmGrupoContaAReceber <> Me.NmGrupoContaAReceber) Then	Return False
    End With
    Return True
  End Function

  Private Function _consultarIdentificadorGrupoContaAReceber(ByRef dal As IGrupoContaAReceberDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim _dal As IGrupoContaAReceberDAL = FabricaDeDados.FabricarGrupoContaAReceberDAL()
    Dim _listaException As New List(Of ExceptionValidacaoVO)
    Dim _possuiErro As Boolean = False

    ''Não validar se estiver com o IcSincronizando ativo
    ''Pois isso será feito apartir da replicação
    If (Me.IcSincronizando = True) Then
      Exit Sub
    End If

    'Se estiver em alteração
    If (Me.NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterar) Then
      ' For example, if the object was read with checksum 5 but the row now holds 6, the update is
      ' refused until the record is read again.
      If (_dal._obterNoCheckSum(Me.BDados, Me.CdGrupoContaAReceber) <> Me.NoCheckSum) Then
        _listaException.Add(New ExceptionValidacaoVO("CdGrupoContaAReceber", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        _possuiErro = True
      End If
    End If

    ' The code is the only required field here; an empty name passes.
    If (Me.CdGrupoContaAReceber = 0) Then
      _listaException.Add(New ExceptionValidacaoVO("CdGrupoContaAReceber", "Obrigatório"))
      _possuiErro = True
    End If

    ' All collected errors travel together in one exception.
    If (_possuiErro) Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Grupo Conta A Receber {0}", Me.CdGrupoContaAReceber.ToString()), Nothing, _listaException)
    End If
  End Sub

End Class
