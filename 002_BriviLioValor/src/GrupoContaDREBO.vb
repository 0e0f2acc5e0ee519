' Holds one DRE account-group row keyed by the pair CdGrupoContaDRE and CdPessoaUsuaria, with a
' name, synchronized flag and checksum. It moves the row to and from the database through
' FabricaDeDados.FabricarGrupoContaDREDAL. Every lookup, existence check and delete passes both
' key parts. The data setters mark the object as updated only on a real change, and _consultar
' clears the mark after loading. _salvar picks insert or update from NoEdicaoObjeto or from
' whether the key pair exists. _alterar writes only when a freshly read copy differs from this
' object.
Option Explicit On

Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

Public Class GrupoContaDREBO

  Private _cdGrupoContaDRE As Integer
  ''' <summary>
  ''' Second half of the key; _consultar treats zero as not informed.
  ''' </summary>
  Private _cdPessoaUsuaria As Integer
  Private _icSincronizado As Boolean
  Private _nmGrupoContaDRE As String
  Private _noCheckSum As Integer
  Private _noEdicaoObjeto As BriviLio.Valor.Comum.Enumerador.TipoEdicao
  Private _icSincronizando As Boolean
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Raised by the data setters on a real change and cleared at the end of _consultar.
  ''' </summary>
  Private _icFoiAtualizado As Boolean = False

  Friend Sub New(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Public Property CdGrupoContaDRE() As Integer
    Get
      Return Me._cdGrupoContaDRE
    End Get

    Set(ByVal value As Integer)
      If (Me._cdGrupoContaDRE <> value) Then
        Me._cdGrupoContaDRE = value
        Me._icFoiAtualizado = True
      End If
    End Set
  End Property

  Public Property CdPessoaUsuaria() As Integer
    Get
      Return Me._cdPessoaUsuaria
    End Get

    Set(ByVal value As Integer)
      If (Me._cdPessoaUsuaria <> value) Then
        Me._cdPessoaUsuaria = value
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

  Public Property NmGrupoContaDRE() As String
    Get
      Return Me._nmGrupoContaDRE
    End Get

    Set(ByVal value As String)
      ' Nothing and "" compare equal in VB, so switching between them does not mark the object as
      ' updated.
      If (Me._nmGrupoContaDRE <> value) Then
        Me._nmGrupoContaDRE = value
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
  ''' Clears both key parts along with the data, but leaves the updated flag and the edit mode as
  ''' they are.
  ''' </summary>
  Public Sub Limpar()

    Me._cdGrupoContaDRE = 0
    Me._cdPessoaUsuaria = 0
    Me._icSincronizado = False
    Me._nmGrupoContaDRE = String.Empty
    Me._noCheckSum = 0
  End Sub

  Public Function FoiAtualizado() As Boolean
    Return Me._icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Friend Sub _consultar()

    ' Both key parts must be non-zero. For example, group 3 with user 0 is refused before any DAL
    ' call.
    If (Me.CdGrupoContaDRE = 0 OrElse Me.CdPessoaUsuaria = 0) Then
      Throw New Exception("Erro na consulta da GrupoContaDRE, não foi informado o código para pesquisa")
    End If

    Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()
    Dim _reader As DbDataReader = Nothing

    Try
      _reader = _dal._consultar(Me.BDados, Me.CdGrupoContaDRE, Me.CdPessoaUsuaria, "")

      ' If no row matches, the fields keep their values, though the updated flag is still cleared
      ' below.
      If (_reader.Read()) Then

        If (_reader("Cd_GrupoContaDRE") IsNot DBNull.Value) Then
          Me.CdGrupoContaDRE = CInt(_reader("Cd_GrupoContaDRE"))
        Else
          Me.CdGrupoContaDRE = 0
        End If

        If (_reader("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
          Me.CdPessoaUsuaria = CInt(_reader("Cd_PessoaUsuaria"))
        Else
          Me.CdPessoaUsuaria = 0
        End If

        If (_reader("Ic_Sincronizado") IsNot DBNull.Value) Then
          Me.IcSincronizado = CBool(_reader("Ic_Sincronizado"))
        Else
          ' Nothing assigned to a Boolean stores False.
          Me.IcSincronizado = Nothing
        End If

        If (_reader("Nm_GrupoContaDRE") IsNot DBNull.Value) Then
          Me.NmGrupoContaDRE = CStr(_reader("Nm_GrupoContaDRE"))
        Else
          Me.NmGrupoContaDRE = String.Empty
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

      Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()

      ' Existence is tested on the pair, so group 3 under user 8 and group 3 under user 9 are
      ' separate rows.
      If (_dal._existe(Me.BDados, Me.CdGrupoContaDRE, Me.CdPessoaUsuaria) = True) Then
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
      Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()

      ' No identifier is assigned here; the key pair goes to the DAL as it stands.
      _validar()
      _dal._incluir(Me.BDados, Me)
    Catch ex As Exception
      Throw ex
    End Try
  End Function

  Friend Function _alterar()

    Try
      _validar()
      Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()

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
      Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()
      _dal._excluir(Me.BDados, Me.CdGrupoContaDRE, Me.CdPessoaUsuaria)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  Friend Function _registroFoiAlterado() As Boolean
    ' The clone carries both key parts, so its reload finds the same row. Code, user, flag and
    ' name are compared, but NoCheckSum is not. If no row is found, the copies stay equal and no
    ' write follows.
    Dim _GrupoContaDREBO As GrupoContaDREBO = Me._clonarObjeto()
    _GrupoContaDREBO._consultar()

    Return Me._objetoEIgual(_GrupoContaDREBO) = False
  End Function

  Friend Function _clonarObjeto() As GrupoContaDREBO
    Dim _GrupoContaDREBO As GrupoContaDREBO = New GrupoContaDREBO(Me.BDados)

    With _GrupoContaDREBO
      .CdGrupoContaDRE = Me.CdGrupoContaDRE
      .CdPessoaUsuaria = Me.CdPessoaUsuaria
      .IcSincronizado = Me.IcSincronizado
      .NmGrupoContaDRE = Me.NmGrupoContaDRE
    End With

    Return _GrupoContaDREBO
  End Function

  Friend Function _objetoEIgual(GrupoContaDREBO As GrupoContaDREBO) As Boolean

    ' Returns False at the first differing field and True only if all four match.
    With GrupoContaDREBO
      If (.CdGrupoContaDRE <> Me.CdGrupoContaDRE) Then	Return False
      If (.CdPessoaUsuaria <> Me.CdPessoaUsuaria) Then	Return False
      If (.IcSincronizado <> Me.IcSincronizado) Then	Return False
      If (.NmGrupoContaDRE <> Me.NmGrupoContaDRE) Then	Return False
    End With
    Return True
  End Function

  Private Function _consultarIdentificadorGrupoContaDRE(ByRef dal As IGrupoContaDREDAL) As Integer
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim _dal As IGrupoContaDREDAL = FabricaDeDados.FabricarGrupoContaDREDAL()
    Dim _listaException As New List(Of ExceptionValidacaoVO)
    Dim _possuiErro As Boolean = False

    ''Não validar se estiver com o IcSincronizando ativo
    ''Pois isso será feito apartir da replicação
    If (Me.IcSincronizando = True) Then
      Exit Sub
    End If

    If (_possuiErro) Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdGrupoContaDRE.ToString()), Nothing, _listaException)
    End If
  End Sub

End Class
