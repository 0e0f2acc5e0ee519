Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class UsuarioBO 

#Region " Propriedades "

Private _conexao As DbConnection

Private _dsHashSenha As String   
''' <summary>
''' Setters set the change flag only when the value really differs. VB string comparison treats
''' Nothing and an empty string as equal, so switching between them marks nothing.
''' </summary>
Public Property DsHashSenha() As String
Get
   Return _dsHashSenha
End Get
Set(ByVal value As String)
   If _dsHashSenha <> value Then
      _dsHashSenha = value
      _icFoiAtualizado = True
   End If
End Set
End Property

Private _idGrupoUsuario As Integer   
''' <summary>
''' Integer properties hold 0 when given Nothing, and validation reads 0 as "not informed".
''' </summary>
Public Property IdGrupoUsuario() As Integer
Get
   Return _idGrupoUsuario
End Get
Set(ByVal value As Integer)
   If _idGrupoUsuario <> value Then
      _idGrupoUsuario = value
      _icFoiAtualizado = True
   End If
End Set
End Property

Private _idUsuario As Integer   
Public Property IdUsuario() As Integer
Get
   Return _idUsuario
End Get
Set(ByVal value As Integer)
   If _idUsuario <> value Then
      _idUsuario = value
      _icFoiAtualizado = True
   End If
End Set
End Property

Private _nmUsuario As String   
Public Property NmUsuario() As String
Get
   Return _nmUsuario
End Get
Set(ByVal value As String)
   If _nmUsuario <> value Then
      _nmUsuario = value
      _icFoiAtualizado = True
   End If
End Set
End Property

Private _nmGrupoUsuario As String   
Public Property NmGrupoUsuario() As String
Get
   Return _nmGrupoUsuario
End Get
Set(ByVal value As String)
   If _nmGrupoUsuario <> value Then
      _nmGrupoUsuario = value
      _icFoiAtualizado = True
   End If
End Set
End Property

Private _noCheckSum As Integer
''' <summary>
''' Utilizado para controlar os objetos sincronizados na alteração, de forma que não permita alterações em objetos antigos.
''' </summary>
Public Property NoCheckSum() As Integer
Get
   Return _noCheckSum
End Get
Set(ByVal value As Integer)
   _noCheckSum = value
End Set
End Property

Private _noEdicaoObjeto As Enumerador.TipoEdicao
''' <summary>
''' Esse controle é ultilizado para controlar a forma de gravação dos objetos no banco.
''' </summary>
Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
Get
   Return _noEdicaoObjeto
End Get
Set(ByVal value As Enumerador.TipoEdicao)
   _noEdicaoObjeto = value
End Set
End Property

Private _icSincronizando As Boolean
Public Property IcSincronizando() As Boolean
Get
   Return _icSincronizando
End Get
Set(ByVal value As Boolean)
   _icSincronizando = value
End Set
End Property

Private _BDados As BancoDeDados
Public Property BDados() As BancoDeDados
Get
   Return _BDados
End Get
Set(ByVal value As BancoDeDados)
   _BDados = value
End Set
End Property

#End Region

''' <summary>
''' Friend, so instances are created only inside this assembly. The database reference is only
''' stored here.
''' </summary>
Friend Sub New(ByRef BDados As BancoDeDados)
_BDados = BDados
End Sub

''' <summary>
''' Limpa o Objeto, setando todos os campos como Nothing
''' </summary>
Public Sub Limpar()
' Fields are written directly, bypassing the setters, so the change flag keeps whatever value
' it had.
_dsHashSenha = String.Empty
_idGrupoUsuario = Nothing
_idUsuario = Nothing
_nmUsuario = String.Empty
_nmGrupoUsuario = String.Empty
_noCheckSum = Nothing
End Sub

Private _icFoiAtualizado As Boolean = False
''' <summary>
''' Verifica se objeto sofreu alguma alteração em seu estado
''' </summary> 
Public Function FoiAtualizado() As Boolean
Return _icFoiAtualizado
End Function


''' <summary>
''' Define o banco de dados utilizado pelo objeto
''' </summary> 
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
_BDados = BDados
End Sub

End Class
