' Holds one row that pairs a QtCentimetros value with a QtLitros value for a TpMedidaTanque, keyed
' by QtCentimetros together with TpMedidaTanque, and moves it through the IMedidaTanqueDAL that
' FabricaDeDados builds. _consultar loads the row for the two key values. _salvar routes to
' _incluir or _alterar, and _alterar writes only when a freshly loaded clone differs. The data
' setters raise _icFoiAtualizado on a real change and _consultar clears it. _validar asks the DAL
' for the stored NoCheckSum and requires both key values to be non-zero, throwing all problems
' together.
Imports BriviLio.Valor.Comum.Enumerador

Public Class MedidaTanqueBO

#Region "Atributos"
	Private _icSincronizado As Boolean
	Private _qtCentimetros As Decimal
	Private _qtLitros As Decimal
	Private _tpMedidaTanque As Byte
	Private _noCheckSum As Int32
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Int32
#End Region

#Region "Construtor"
	Friend Sub New(ByRef BDados As BancoDeDados)
		Me._BDados = BDados
	End Sub
#End Region

#Region "Propriedades"
	Public Property IcSincronizado() As Boolean
		Get
			Return Me._icSincronizado
		End Get
        Set(ByVal value As Boolean)
            If Not (Me._icSincronizado = value) Then
                Me._icSincronizado = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	''' <summary>
	''' Part of the key: changing it on a loaded object makes _consultar, _existe and _excluir
	''' address a different row.
	''' </summary>
	Public Property QtCentimetros() As Decimal
		Get
			Return Me._qtCentimetros
		End Get
        Set(ByVal value As Decimal)
            If Not (Me._qtCentimetros = value) Then
                Me._qtCentimetros = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property QtLitros() As Decimal
		Get
			Return Me._qtLitros
		End Get
        Set(ByVal value As Decimal)
            If Not (Me._qtLitros = value) Then
                Me._qtLitros = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property TpMedidaTanque() As Byte
		Get
			Return Me._tpMedidaTanque
		End Get
        Set(ByVal value As Byte)
            If Not (Me._tpMedidaTanque = value) Then
                Me._tpMedidaTanque = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property

    Public Property NoCheckSum As Int32
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Int32)
            _noCheckSum = value
        End Set
    End Property

    Public Property NoEdicaoObjeto As TipoEdicao
        Get
            Return _noEdicaoObjeto
        End Get
        Set(ByVal value As TipoEdicao)
            _noEdicaoObjeto = value
        End Set
    End Property

    Public Property IcSincronizando As Boolean
        Get
            Return _icSincronizando
        End Get
        Set(ByVal value As Boolean)
            _icSincronizando = value
        End Set
    End Property

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get

    End Property

#End Region

#Region "Função do objeto"
	''' <summary>
	''' Resets the five data fields to 0 or False by writing them directly, leaving
	''' _icFoiAtualizado, NoEdicaoObjeto, IcSincronizando and BDados as they were.
	''' </summary>
	Public Sub Limpar()
		Me._icSincronizado = Nothing
		Me._qtCentimetros = Nothing
		Me._qtLitros = Nothing
		Me._tpMedidaTanque = Nothing
		Me._noCheckSum = Nothing
	End Sub

	Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Friend Sub _consultar()
		' A Decimal or Byte compared with Nothing is compared with zero, so QtCentimetros 0 or
		' TpMedidaTanque 0 is treated as no key and throws.
		If Me.QtCentimetros = Nothing OrElse Me.TpMedidaTanque = Nothing Then
			Throw New Exception("Erro na consulta da MedidaTanque, não foi informado o código para pesquisa")
		End If

    Dim dalFabrica As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
    Dim dr As Common.DbDataReader = Nothing
    Try

      dr = dalFabrica._consultar(Me.BDados, Me.QtCentimetros, Me.TpMedidaTanque)
      ' A DBNull column becomes 0 or False through the setter. If no row is found the current
      ' values stay, and the flag is still cleared below.
      If dr.Read Then
        If (dr("Ic_Sincronizado") Is System.DBNull.Value) = False Then
          Me.IcSincronizado = dr("Ic_Sincronizado")
        Else
          Me.IcSincronizado = Nothing
        End If
        If (dr("Qt_Centimetros") Is System.DBNull.Value) = False Then
          Me.QtCentimetros = dr("Qt_Centimetros")
        Else
          Me.QtCentimetros = Nothing
        End If
        If (dr("Qt_Litros") Is System.DBNull.Value) = False Then
          Me.QtLitros = dr("Qt_Litros")
        Else
          Me.QtLitros = Nothing
        End If
        If (dr("Tp_MedidaTanque") Is System.DBNull.Value) = False Then
          Me.TpMedidaTanque = dr("Tp_MedidaTanque")
        Else
          Me.TpMedidaTanque = Nothing
        End If
        ' NoCheckSum is set without change tracking, and a null stored checksum reads as 0.
        If (dr("No_CheckSum") Is System.DBNull.Value) = False Then
          NoCheckSum = dr("No_CheckSum")
        Else
          NoCheckSum = 0
        End If

      End If
      _icFoiAtualizado = False
    Catch Ex As Exception
      Throw Ex
    Finally
      If Not (dr Is Nothing) Then
        dr.Close()
      End If
    End Try
	End Sub

	Friend Sub _salvar()
    Try
      If NoEdicaoObjeto = TipoEdicao.Incluir Then
        _incluir()
      ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
        _alterar()
      Else
        Dim dalFabrica As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
        ' Without an explicit mode the key decides. _validar then skips the checksum test, because
        ' that test applies only to TipoEdicao.Alterar.
        Dim icExiste As Boolean = dalFabrica._existe(Me.BDados, Me.QtCentimetros, Me.TpMedidaTanque)

        If icExiste Then
          _alterar()
        Else
          _incluir()
        End If
      End If
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

	''' <summary>
	''' Unlike MedicaoDeTanqueBO, no identifier is fetched: the key is the QtCentimetros and
	''' TpMedidaTanque values already set, which _validar requires to be non-zero.
	''' </summary>
	Friend Function _incluir() As Int32
    Try
      Dim dalFabrica As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
      _validar()
      dalFabrica._incluir(Me.BDados, Me)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

	Friend Function _alterar()
    Try
      _validar()
      Dim dalFabrica As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
      ' Skips the write when the stored row already has the same four values.
      If _registroFoiAlterado() Then
        dalFabrica._alterar(Me.BDados, Me)
      End If
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

	Friend Sub _excluir()
    Try
      Dim dalFabrica As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
      dalFabrica._excluir(Me.BDados, Me.QtCentimetros, Me.TpMedidaTanque)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

	Friend Function _registroFoiAlterado() As Boolean
    ' The copy is reloaded by the current key; if no row exists, it keeps the copied values and
    ' compares equal.
    Dim obj = Me._clonarObjeto()
    obj._consultar()
    Return Not Me._objetoEIgual(obj)
  End Function

  Friend Function _clonarObjeto() As MedidaTanqueBO
    Dim obj As MedidaTanqueBO = New MedidaTanqueBO(Me.BDados)
    With obj
			.IcSincronizado = Me.IcSincronizado
			.QtCentimetros = Me.QtCentimetros
			.QtLitros = Me.QtLitros
			.TpMedidaTanque = Me.TpMedidaTanque
    End With
    Return obj
  End Function

	Friend Function _objetoEIgual(MedidaTanqueBO As MedidaTanqueBO) As Boolean
    With MedidaTanqueBO
			' NoCheckSum is not compared, so a difference only in checksum does not trigger a
			' write.
			If Not (.IcSincronizado = Me.IcSincronizado) Then Return False
			If Not (.QtCentimetros = Me.QtCentimetros) Then Return False
			If Not (.QtLitros = Me.QtLitros) Then Return False
			If Not (.TpMedidaTanque = Me.TpMedidaTanque) Then Return False

    End With
    Return True
  End Function

  Private Function _consultarIdentificadorMedidaTanque(ByRef dal As IMedidaTanqueDAL) As Int32
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
    Dim listaRegraDeNegocioVO As New List(Of ExceptionValidacaoVO)
    Dim icTemErro As Boolean = False

    ' While synchronising, neither the checksum test nor the required-field checks run.
    If IcSincronizando Then Exit Sub

    If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
      ' Reads only the stored checksum instead of reloading the whole row. Example: the object was
      ' loaded with NoCheckSum 4 and the stored value is now 5, so an entry is added under
      ' QtCentimetros.
      If dalMedidaTanque._obterNoCheckSum(Me.BDados, Me.QtCentimetros, Me.TpMedidaTanque) <> Me.NoCheckSum Then
        listaRegraDeNegocioVO.Add(New ExceptionValidacaoVO("QtCentimetros", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        icTemErro = True
      End If
    End If
		' Every failed rule is recorded before anything is thrown. For example, QtCentimetros 0
		' and TpMedidaTanque 0 in Alterar mode with a stale checksum gives three entries in one
		' exception.
		If Me.QtCentimetros = Nothing Then
			listaRegraDeNegocioVO.Add(New ExceptionValidacaoVO("QtCentimetros", "Obrigatório"))
			icTemErro = True
		End If
		If Me.TpMedidaTanque = Nothing Then
			listaRegraDeNegocioVO.Add(New ExceptionValidacaoVO("TpMedidaTanque", "Obrigatório"))
			icTemErro = True
		End If

    If icTemErro Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Medida Tanque"), Nothing, listaRegraDeNegocioVO)
    End If
  End Sub
#End Region

End Class
