' Keeps one fiscal printer identity record, keyed by IDNumSerie, and loads, inserts, updates or
' deletes it through the data-access object that FabricaDeDados builds. Setters raise a change
' flag that _consultar clears after loading. _salvar chooses insert or update from NoEdicaoObjeto
' or from whether the key exists. Updates must pass a checksum check in _validar, and they are
' written only when the values differ from a reloaded copy.
Imports System.Data.Common
Public Class MFDIdentidadeECFBO
 Private _conexao As DbConnection
#Region "Propriedades do Objeto"
#Region "IcSincronizado"
 Private _icSincronizado As Boolean
 ''' <summary>
 ''' The change flag is raised only when the value actually differs. Because of VB string equality,
 ''' assigning String.Empty over Nothing keeps Nothing and raises no flag.
 ''' </summary>
 Public Property IcSincronizado As Boolean
  Get
   Return _icSincronizado
  End Get
  Set(value As Boolean)
   If Not _icSincronizado = value Then
    _icSincronizado = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "IDNumSerie"
 Private _iDNumSerie As String
 Public Property IDNumSerie As String
  Get
   Return _iDNumSerie
  End Get
  Set(value As String)
   If Not _iDNumSerie = value Then
    _iDNumSerie = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Marca"
 Private _marca As String
 Public Property Marca As String
  Get
   Return _marca
  End Get
  Set(value As String)
   If Not _marca = value Then
    _marca = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Modelo"
 Private _modelo As String
 Public Property Modelo As String
  Get
   Return _modelo
  End Get
  Set(value As String)
   If Not _modelo = value Then
    _modelo = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Tipo"
 Private _tipo As String
 Public Property Tipo As String
  Get
   Return _tipo
  End Get
  Set(value As String)
   If Not _tipo = value Then
    _tipo = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
 ''' <summary>
 ''' Not flagged as a change. It holds the checksum loaded by _consultar and is checked against the
 ''' database in _validar.
 ''' </summary>
 Private _noCheckSum As Integer
 Public Property NoCheckSum As Integer
  Get
   Return _noCheckSum
  End Get
  Set(value As Integer)
   _noCheckSum = value
  End Set
 End Property
#End Region
 Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
 Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
  Get
   Return _noEdicaoObjeto
  End Get
  Set(value As Comum.Enumerador.TipoEdicao)
   _noEdicaoObjeto = value
  End Set
 End Property
 Dim _icSincronizando As Boolean
 Public Property IcSincronizando As Boolean
  Get
   Return _icSincronizando
  End Get
  Set(value As Boolean)
   _icSincronizando = value
  End Set
 End Property
 Dim _BDados As BancoDeDados
 Public ReadOnly Property BDados() As BancoDeDados
  Get
   Return _BDados
  End Get
 End Property
 ''' <summary>
 ''' Resets the fields without touching FoiAtualizado: Booleans to False, strings to String.Empty
 ''' and the checksum to 0.
 ''' </summary>
 Public Sub Limpar()
  _icSincronizado = Nothing
  _iDNumSerie = String.Empty
  _marca = String.Empty
  _modelo = String.Empty
  _tipo = String.Empty
  _noCheckSum = Nothing
 End Sub
 Private _icFoiAtualizado As Boolean = False
 Public Function FoiAtualizado() As Boolean
  Return _icFoiAtualizado
 End Function
 Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
  _BDados = BDados
 End Sub
 Friend Sub New(ByRef BDados As BancoDeDados)
  _BDados = BDados
 End Sub
 Friend Sub _consultar()
  ' VB string equality makes this reject both an empty key and a key that is Nothing.
  If IDNumSerie = String.Empty Then Throw New Exception("Erro na consulta da MFDIdentidadeECF, não foi informado o código para pesquisa")
  Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
  Dim dr As DbDataReader = Nothing
  Try
   dr = dal._consultar(BDados, IDNumSerie)
   ' Only the first matching row is read, and without a match the properties stay as they were.
   ' The flag below is cleared in either case.
   If dr.Read = True Then
    If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
    If Not dr("IDNumSerie") Is DBNull.Value Then IDNumSerie = dr("IDNumSerie") Else IDNumSerie = String.Empty
    If Not dr("Marca") Is DBNull.Value Then Marca = dr("Marca") Else Marca = String.Empty
    If Not dr("Modelo") Is DBNull.Value Then Modelo = dr("Modelo") Else Modelo = String.Empty
    If Not dr("Tipo") Is DBNull.Value Then Tipo = dr("Tipo") Else Tipo = String.Empty
    If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
   End If
   ' The setters above have just raised the flag, so clearing it here makes a freshly loaded
   ' object report no pending changes.
   _icFoiAtualizado = False
  Catch ex As Exception
   Throw ex
  Finally
   If dr IsNot Nothing Then dr.Close()
  End Try
 End Sub
 Friend Sub _salvar()
  Try
   If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
    _incluir()
   ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
    _alterar()
   Else
    ' Without an explicit mode the existence of IDNumSerie decides the branch. Because the mode is
    ' not Alterando, that update skips the checksum comparison.
    Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
    If dal._existe(BDados, IDNumSerie) Then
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
   Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
   _validar()
   dal._incluir(BDados, Me)
  Catch ex As Exception
   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Validation comes first, so a stale checksum throws even when nothing differs. The write happens
 ''' only if _registroFoiAlterado reports a difference.
 ''' </summary>
 Friend Function _alterar()
  Try
   _validar()
   Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
   If _registroFoiAlterado() = True Then
    dal._alterar(BDados, Me)
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function
 Friend Sub _excluir()
  Try
   Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
   dal._excluir(BDados, IDNumSerie)
  Catch ex As Exception
   Throw ex
  End Try
 End Sub
 ''' <summary>
 ''' The clone keeps IDNumSerie and is reloaded from the database. A missing row leaves the copied
 ''' values in place, so the comparison finds them equal and no update is written.
 ''' </summary>
 Friend Function _registroFoiAlterado() As Boolean
  Dim objOriginal As MFDIdentidadeECFBO = Me._clonarObjeto
  objOriginal._consultar()
  Return Not Me._objetoEIgual(objOriginal)
 End Function
 ''' <summary>
 ''' NoCheckSum and the mode flags are not copied. _objetoEIgual compares the same five properties
 ''' that this method copies.
 ''' </summary>
 Friend Function _clonarObjeto() As MFDIdentidadeECFBO
  Dim MFDIdentidadeECFBO As New MFDIdentidadeECFBO(BDados)
  With MFDIdentidadeECFBO
   .IcSincronizado = IcSincronizado
   .IDNumSerie = IDNumSerie
   .Marca = Marca
   .Modelo = Modelo
   .Tipo = Tipo
  End With
  Return MFDIdentidadeECFBO
 End Function
 Friend Function _objetoEIgual(ByVal MFDIdentidadeECFBO As MFDIdentidadeECFBO) As Boolean
  With MFDIdentidadeECFBO
   If Not .IcSincronizado = IcSincronizado Then Return False
   If Not .IDNumSerie = IDNumSerie Then Return False
   If Not .Marca = Marca Then Return False
   If Not .Modelo = Modelo Then Return False
   If Not .Tipo = Tipo Then Return False
  End With
  Return True
 End Function
 Private Function _consultarIdentificadorMFDIdentidadeECF(ByRef dal As IMFDIdentidadeECFDAL) As Integer
  Return dal._consultarIdentificador(BDados)
 End Function
 ''' <summary>
 ''' Skipped entirely while IcSincronizando is True. Otherwise errors are gathered and thrown
 ''' together.
 ''' </summary>
 Private Sub _validar()
  Dim dal As IMFDIdentidadeECFDAL = FabricaDeDados.FabricarMFDIdentidadeECFDAL
  Dim errosValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
  Dim existeErroValidacao As Boolean = False
  If IcSincronizando Then Exit Sub
  If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
   ' A mismatch means the row changed after this object was loaded. For example, a loaded value of
   ' 3 against a stored value of 4 blocks the update.
   Dim nCheckSum As Integer = dal._obterNoCheckSum(BDados, IDNumSerie)
   If Not nCheckSum = NoCheckSum Then
    errosValidacao.Add(New ExceptionValidacaoVO("CdMFDIdentidadeECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
    existeErroValidacao = True
   End If
  End If
  ' The message carries the serial key, and the collected validation errors travel with the
  ' exception.
  If existeErroValidacao = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", IDNumSerie.ToString), Nothing, errosValidacao)
 End Sub
End Class
