' Holds one fiscal coupon record, keyed by contCOO, in memory and moves it to and from the
' database through the data-access object that FabricaDeDados builds, using the BancoDeDados given
' at construction. Each data property setter raises a change flag when its value differs.
' _consultar loads the row and clears that flag. _salvar picks insert or update from
' NoEdicaoObjeto, or from whether the key already exists. An update first passes _validar's
' checksum check and is then written only if the in-memory values differ from a freshly reloaded
' copy.
Imports System.Data.Common
Public Class MFDCuponsFiscaisBO
 Private _conexao As DbConnection
#Region "Propriedades do Objeto"
#Region "Cancelado"
 Private _cancelado As Boolean
 ''' <summary>
 ''' The setter raises _icFoiAtualizado only when the new value differs from the stored one, so
 ''' assigning the current value again leaves FoiAtualizado unchanged. Every data property below
 ''' repeats this pattern.
 ''' </summary>
 Public Property Cancelado As Boolean
  Get
   Return _cancelado
  End Get
  Set(value As Boolean)
   If Not _cancelado = value Then
    _cancelado = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "CNPJCPFConsumidor"
 Private _cNPJCPFConsumidor As String
 ''' <summary>
 ''' VB string equality treats Nothing and String.Empty as equal. If the field is Nothing and
 ''' String.Empty is assigned, the field stays Nothing and the change flag is not raised.
 ''' </summary>
 Public Property CNPJCPFConsumidor As String
  Get
   Return _cNPJCPFConsumidor
  End Get
  Set(value As String)
   If Not _cNPJCPFConsumidor = value Then
    _cNPJCPFConsumidor = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "contCCF"
 Private _contCCF As Integer
 Public Property contCCF As Integer
  Get
   Return _contCCF
  End Get
  Set(value As Integer)
   If Not _contCCF = value Then
    _contCCF = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "contCOO"
 Private _contCOO As Integer
 Public Property contCOO As Integer
  Get
   Return _contCOO
  End Get
  Set(value As Integer)
   If Not _contCOO = value Then
    _contCOO = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "contCRZ"
 Private _contCRZ As Integer
 Public Property contCRZ As Integer
  Get
   Return _contCRZ
  End Get
  Set(value As Integer)
   If Not _contCRZ = value Then
    _contCRZ = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "CupomAdicional"
 Private _cupomAdicional As Boolean
 Public Property CupomAdicional As Boolean
  Get
   Return _cupomAdicional
  End Get
  Set(value As Boolean)
   If Not _cupomAdicional = value Then
    _cupomAdicional = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "DescontoISSDesabilitado"
 Private _descontoISSDesabilitado As Boolean
 Public Property DescontoISSDesabilitado As Boolean
  Get
   Return _descontoISSDesabilitado
  End Get
  Set(value As Boolean)
   If Not _descontoISSDesabilitado = value Then
    _descontoISSDesabilitado = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Endereco"
 Private _endereco As String
 Public Property Endereco As String
  Get
   Return _endereco
  End Get
  Set(value As String)
   If Not _endereco = value Then
    _endereco = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "HoraInicio"
 Private _horaInicio As DateTime
 Public Property HoraInicio As DateTime
  Get
   Return _horaInicio
  End Get
  Set(value As DateTime)
   If Not _horaInicio = value Then
    _horaInicio = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "IcSincronizado"
 Private _icSincronizado As Boolean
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
#Region "Nome"
 Private _nome As String
 Public Property Nome As String
  Get
   Return _nome
  End Get
  Set(value As String)
   If Not _nome = value Then
    _nome = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "SomaPgto"
 Private _somaPgto As Decimal
 Public Property SomaPgto As Decimal
  Get
   Return _somaPgto
  End Get
  Set(value As Decimal)
   If Not _somaPgto = value Then
    _somaPgto = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "SubTotal"
 Private _subTotal As Decimal
 Public Property SubTotal As Decimal
  Get
   Return _subTotal
  End Get
  Set(value As Decimal)
   If Not _subTotal = value Then
    _subTotal = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "TextoSuplementar"
 Private _textoSuplementar As String
 Public Property TextoSuplementar As String
  Get
   Return _textoSuplementar
  End Get
  Set(value As String)
   If Not _textoSuplementar = value Then
    _textoSuplementar = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Total"
 Private _total As Decimal
 Public Property Total As Decimal
  Get
   Return _total
  End Get
  Set(value As Decimal)
   If Not _total = value Then
    _total = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "Troco"
 Private _troco As Decimal
 Public Property Troco As Decimal
  Get
   Return _troco
  End Get
  Set(value As Decimal)
   If Not _troco = value Then
    _troco = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "ValorAcrescimo"
 Private _valorAcrescimo As Decimal
 Public Property ValorAcrescimo As Decimal
  Get
   Return _valorAcrescimo
  End Get
  Set(value As Decimal)
   If Not _valorAcrescimo = value Then
    _valorAcrescimo = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
#Region "ValorDesconto"
 Private _valorDesconto As Decimal
 Public Property ValorDesconto As Decimal
  Get
   Return _valorDesconto
  End Get
  Set(value As Decimal)
   If Not _valorDesconto = value Then
    _valorDesconto = value
    _icFoiAtualizado = True
   End If
  End Set
 End Property
#End Region
 ''' <summary>
 ''' This setter deliberately does not raise the change flag. The value comes from No_CheckSum in
 ''' _consultar, and _validar compares it with the stored checksum before an update.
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
 ''' <summary>
 ''' Selects the branch in _salvar, and the checksum check in _validar runs only when this is
 ''' Alterando.
 ''' </summary>
 Dim _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
 Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
  Get
   Return _noEdicaoObjeto
  End Get
  Set(value As Comum.Enumerador.TipoEdicao)
   _noEdicaoObjeto = value
  End Set
 End Property
 ''' <summary>
 ''' While True, _validar returns at once, so neither the checksum check nor any validation error
 ''' applies.
 ''' </summary>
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
 ''' Writes the backing fields directly, so FoiAtualizado keeps its current value. Nothing resets
 ''' the numeric fields to 0, the Boolean fields to False and HoraInicio to DateTime.MinValue.
 ''' </summary>
 Public Sub Limpar()
  _cancelado = Nothing
  _cNPJCPFConsumidor = String.Empty
  _contCCF = Nothing
  _contCOO = Nothing
  _contCRZ = Nothing
  _cupomAdicional = Nothing
  _descontoISSDesabilitado = Nothing
  _endereco = String.Empty
  _horaInicio = Nothing
  _icSincronizado = Nothing
  _nome = String.Empty
  _somaPgto = Nothing
  _subTotal = Nothing
  _textoSuplementar = String.Empty
  _total = Nothing
  _troco = Nothing
  _valorAcrescimo = Nothing
  _valorDesconto = Nothing
  _noCheckSum = Nothing
 End Sub
 ''' <summary>
 ''' Raised by any data setter that changes a value and cleared only at the end of _consultar.
 ''' </summary>
 Private _icFoiAtualizado As Boolean = False
 Public Function FoiAtualizado() As Boolean
  Return _icFoiAtualizado
 End Function
 ''' <summary>
 ''' Replaces the database object used by every later load, save or delete call on this instance.
 ''' </summary>
 Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
  _BDados = BDados
 End Sub
 Friend Sub New(ByRef BDados As BancoDeDados)
  _BDados = BDados
 End Sub
 Friend Sub _consultar()
  ' contCOO = Nothing is a comparison with 0, so a coupon number of 0 is rejected as not informed.
  If contCOO = Nothing Then Throw New Exception("Erro na consulta da MFDCuponsFiscais, não foi informado o código para pesquisa")
  Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
  Dim dr As DbDataReader = Nothing
  Try
   dr = dal._consultar(BDados, contCOO)
   ' Only the first row is read. If no row matches, every property keeps the value it had before
   ' the call.
   If dr.Read = True Then
    If Not dr("Cancelado") Is DBNull.Value Then Cancelado = dr("Cancelado") Else Cancelado = Nothing
    If Not dr("CNPJ_CPFConsumidor") Is DBNull.Value Then CNPJCPFConsumidor = dr("CNPJ_CPFConsumidor") Else CNPJCPFConsumidor = String.Empty
    If Not dr("contCCF") Is DBNull.Value Then contCCF = dr("contCCF") Else contCCF = Nothing
    If Not dr("contCOO") Is DBNull.Value Then contCOO = dr("contCOO") Else contCOO = Nothing
    If Not dr("contCRZ") Is DBNull.Value Then contCRZ = dr("contCRZ") Else contCRZ = Nothing
    If Not dr("CupomAdicional") Is DBNull.Value Then CupomAdicional = dr("CupomAdicional") Else CupomAdicional = Nothing
    If Not dr("DescontoISSDesabilitado") Is DBNull.Value Then DescontoISSDesabilitado = dr("DescontoISSDesabilitado") Else DescontoISSDesabilitado = Nothing
    If Not dr("Endereco") Is DBNull.Value Then Endereco = dr("Endereco") Else Endereco = String.Empty
    If Not dr("HoraInicio") Is DBNull.Value Then HoraInicio = dr("HoraInicio") Else HoraInicio = Nothing
    If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
    If Not dr("Nome") Is DBNull.Value Then Nome = dr("Nome") Else Nome = String.Empty
    If Not dr("SomaPgto") Is DBNull.Value Then SomaPgto = dr("SomaPgto") Else SomaPgto = Nothing
    If Not dr("SubTotal") Is DBNull.Value Then SubTotal = dr("SubTotal") Else SubTotal = Nothing
    If Not dr("TextoSuplementar") Is DBNull.Value Then TextoSuplementar = dr("TextoSuplementar") Else TextoSuplementar = String.Empty
    If Not dr("Total") Is DBNull.Value Then Total = dr("Total") Else Total = Nothing
    If Not dr("Troco") Is DBNull.Value Then Troco = dr("Troco") Else Troco = Nothing
    If Not dr("ValorAcrescimo") Is DBNull.Value Then ValorAcrescimo = dr("ValorAcrescimo") Else ValorAcrescimo = Nothing
    If Not dr("ValorDesconto") Is DBNull.Value Then ValorDesconto = dr("ValorDesconto") Else ValorDesconto = Nothing
    If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
   End If
   ' The setters above have just raised the flag, so it is cleared here so that a freshly loaded
   ' object reports no pending changes. This also happens when no row was found.
   _icFoiAtualizado = False
  Catch ex As Exception
   Throw ex
  Finally
   ' The reader is closed on success and on error alike. It stays Nothing if the DAL call itself
   ' failed.
   If dr IsNot Nothing Then dr.Close()
  End Try
 End Sub
 ''' <summary>
 ''' Incluindo always inserts and Alterando always updates. Any other mode asks the DAL whether
 ''' contCOO exists and then updates or inserts.
 ''' </summary>
 Friend Sub _salvar()
  Try
   If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Incluindo Then
    _incluir()
   ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
    _alterar()
   Else
    ' On this path NoEdicaoObjeto is not Alterando, so the update reached through _alterar skips
    ' the checksum comparison in _validar.
    Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
    If dal._existe(BDados, contCOO) Then
     _alterar()
    Else
     _incluir()
    End If
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Sub
 ''' <summary>
 ''' Validation runs before the insert, so a validation error leaves the database untouched.
 ''' </summary>
 Friend Function _incluir() As Integer
  Try
   Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
   _validar()
   dal._incluir(BDados, Me)
  Catch ex As Exception
   Throw ex
  End Try
 End Function
 ''' <summary>
 ''' Validation runs before the comparison. A checksum mismatch therefore throws even when no field
 ''' differs, and a matching record with no differences causes no write at all.
 ''' </summary>
 Friend Function _alterar()
  Try
   _validar()
   Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
   If _registroFoiAlterado() = True Then
    dal._alterar(BDados, Me)
   End If
  Catch ex As Exception
   Throw ex
  End Try
 End Function
 Friend Sub _excluir()
  Try
   Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
   dal._excluir(BDados, contCOO)
  Catch ex As Exception
   Throw ex
  End Try
 End Sub
 ''' <summary>
 ''' The clone keeps contCOO, so reloading it fetches the same row and replaces the copied values
 ''' with the stored ones. If the row is missing, the clone keeps the copied values and compares
 ''' equal, so this returns False and _alterar writes nothing.
 ''' </summary>
 Friend Function _registroFoiAlterado() As Boolean
  Dim objOriginal As MFDCuponsFiscaisBO = Me._clonarObjeto
  objOriginal._consultar()
  Return Not Me._objetoEIgual(objOriginal)
 End Function
 ''' <summary>
 ''' Copies every data property but not NoCheckSum, NoEdicaoObjeto or IcSincronizando. The clone
 ''' starts with NoCheckSum 0 until its own _consultar fills it.
 ''' </summary>
 Friend Function _clonarObjeto() As MFDCuponsFiscaisBO
  Dim MFDCuponsFiscaisBO As New MFDCuponsFiscaisBO(BDados)
  With MFDCuponsFiscaisBO
   .Cancelado = Cancelado
   .CNPJCPFConsumidor = CNPJCPFConsumidor
   .contCCF = contCCF
   .contCOO = contCOO
   .contCRZ = contCRZ
   .CupomAdicional = CupomAdicional
   .DescontoISSDesabilitado = DescontoISSDesabilitado
   .Endereco = Endereco
   .HoraInicio = HoraInicio
   .IcSincronizado = IcSincronizado
   .Nome = Nome
   .SomaPgto = SomaPgto
   .SubTotal = SubTotal
   .TextoSuplementar = TextoSuplementar
   .Total = Total
   .Troco = Troco
   .ValorAcrescimo = ValorAcrescimo
   .ValorDesconto = ValorDesconto
  End With
  Return MFDCuponsFiscaisBO
 End Function
 ''' <summary>
 ''' Compares the same eighteen data properties that _clonarObjeto copies. NoCheckSum and the mode
 ''' flags are not compared, so a checksum-only difference counts as equal.
 ''' </summary>
 Friend Function _objetoEIgual(ByVal MFDCuponsFiscaisBO As MFDCuponsFiscaisBO) As Boolean
  With MFDCuponsFiscaisBO
   If Not .Cancelado = Cancelado Then Return False
   If Not .CNPJCPFConsumidor = CNPJCPFConsumidor Then Return False
   If Not .contCCF = contCCF Then Return False
   If Not .contCOO = contCOO Then Return False
   If Not .contCRZ = contCRZ Then Return False
   If Not .CupomAdicional = CupomAdicional Then Return False
   If Not .DescontoISSDesabilitado = DescontoISSDesabilitado Then Return False
   If Not .Endereco = Endereco Then Return False
   If Not .HoraInicio = HoraInicio Then Return False
   If Not .IcSincronizado = IcSincronizado Then Return False
   If Not .Nome = Nome Then Return False
   If Not .SomaPgto = SomaPgto Then Return False
   If Not .SubTotal = SubTotal Then Return False
   If Not .TextoSuplementar = TextoSuplementar Then Return False
   If Not .Total = Total Then Return False
   If Not .Troco = Troco Then Return False
   If Not .ValorAcrescimo = ValorAcrescimo Then Return False
   If Not .ValorDesconto = ValorDesconto Then Return False
  End With
  Return True
 End Function
 ''' <summary>
 ''' Delegates to the DAL with the current database object. The DAL decides which identifier it
 ''' returns.
 ''' </summary>
 Private Function _consultarIdentificadorMFDCuponsFiscais(ByRef dal As IMFDCuponsFiscaisDAL) As Integer
  Return dal._consultarIdentificador(BDados)
 End Function
 ''' <summary>
 ''' Errors are collected into errosValidacao and raised together as one ErroValidacaoException. At
 ''' present the only check is the checksum comparison.
 ''' </summary>
 Private Sub _validar()
  Dim dal As IMFDCuponsFiscaisDAL = FabricaDeDados.FabricarMFDCuponsFiscaisDAL
  Dim errosValidacao As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)
  Dim existeErroValidacao As Boolean = False
  ' This early exit happens before any DAL checksum query, so synchronising objects never touch
  ' the database here.
  If IcSincronizando Then Exit Sub
  Dim nCheckSum As Integer
  ' Detects a stale copy. If NoCheckSum was loaded as 5 and the stored row now reports 6, the
  ' values differ and the update is refused.
  If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Alterando Then
   nCheckSum = dal._obterNoCheckSum(BDados, contCOO)
   If Not nCheckSum = NoCheckSum Then
    errosValidacao.Add(New ExceptionValidacaoVO("CdMFDCuponsFiscais", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
    existeErroValidacao = True
   End If
  End If
  ' The message includes the coupon number. For contCOO 120, for example, it reads "Erro na
  ' validação da 120", and the collected errors are attached.
  If existeErroValidacao = True Then Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", contCOO.ToString), Nothing, errosValidacao)
 End Sub
End Class
