' Holds one tank measurement row, identified by the three codes CdMedicaoDeTanque,
' CdMedidorDeTanque and CdPessoaUsuaria, and moves it to and from the database through the
' IMedicaoDeTanqueDAL that FabricaDeDados builds. _consultar fills the object from a data reader.
' _salvar picks _incluir or _alterar, and _alterar writes only when a freshly loaded clone differs
' from this object. The setters of the eight data properties raise _icFoiAtualizado on a real
' change, and _consultar clears it after loading. _validar rejects an update whose NoCheckSum no
' longer matches the stored row, unless IcSincronizando is set.
Imports BriviLio.Valor.Comum.Enumerador

Public Class MedicaoDeTanqueBO

#Region "Atributos"
	Private _cdMedicaoDeTanque As Int32
	Private _cdMedidorDeTanque As Int32
	Private _cdPessoaUsuaria As Int32
	Private _dtMedicaoDoTanque As DateTime
	Private _icRecebendoProduto As Boolean
	Private _icSincronizado As Boolean
	Private _noTanque As Byte
	Private _qtLitros As Decimal
	Private _noCheckSum As Int32
	Private _noEdicaoObjeto As TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	''' <summary>
	''' Dirty flag read by FoiAtualizado. The data property setters raise it only when the new value
	''' differs, and it is reset to False at the end of a _consultar that does not throw.
	''' </summary>
	Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Int32
#End Region

#Region "Construtor"
	''' <summary>
	''' Friend, so instances are created inside this assembly. The connection passed here is the one
	''' every DAL call of this object and of its clones uses, until DefinirBDados replaces it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		Me._BDados = BDados
	End Sub
#End Region

#Region "Propriedades"
	Public Property CdMedicaoDeTanque() As Int32
		Get
			Return Me._cdMedicaoDeTanque
		End Get
        Set(ByVal value As Int32)
            ' Assigning the same value leaves _icFoiAtualizado untouched, so reloading identical
            ' data does not mark the object as changed; the other data setters follow the same
            ' pattern.
            If Not (Me._cdMedicaoDeTanque = value) Then
                Me._cdMedicaoDeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property CdMedidorDeTanque() As Int32
		Get
			Return Me._cdMedidorDeTanque
		End Get
        Set(ByVal value As Int32)
            If Not (Me._cdMedidorDeTanque = value) Then
                Me._cdMedidorDeTanque = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property CdPessoaUsuaria() As Int32
		Get
			Return Me._cdPessoaUsuaria
		End Get
        Set(ByVal value As Int32)
            If Not (Me._cdPessoaUsuaria = value) Then
                Me._cdPessoaUsuaria = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property DtMedicaoDoTanque() As DateTime
		Get
			Return Me._dtMedicaoDoTanque
		End Get
        Set(ByVal value As DateTime)
            If Not (Me._dtMedicaoDoTanque = value) Then
                Me._dtMedicaoDoTanque = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
	Public Property IcRecebendoProduto() As Boolean
		Get
			Return Me._icRecebendoProduto
		End Get
        Set(ByVal value As Boolean)
            If Not (Me._icRecebendoProduto = value) Then
                Me._icRecebendoProduto = value
                _icFoiAtualizado = True
            End If
        End Set
	End Property
	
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
	
	Public Property NoTanque() As Byte
		Get
			Return Me._noTanque
		End Get
        Set(ByVal value As Byte)
            If Not (Me._noTanque = value) Then
                Me._noTanque = value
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

    ''' <summary>
    ''' NoCheckSum, NoEdicaoObjeto and IcSincronizando are control values: their setters do not
    ''' raise _icFoiAtualizado, and _clonarObjeto and _objetoEIgual ignore them.
    ''' </summary>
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
	''' Resets the nine data fields to their type defaults (0, False, DateTime.MinValue) by writing
	''' the fields directly, so _icFoiAtualizado, NoEdicaoObjeto, IcSincronizando and BDados keep
	''' their values.
	''' </summary>
	Public Sub Limpar()
		Me._cdMedicaoDeTanque = Nothing
		Me._cdMedidorDeTanque = Nothing
		Me._cdPessoaUsuaria = Nothing
		Me._dtMedicaoDoTanque = Nothing
		Me._icRecebendoProduto = Nothing
		Me._icSincronizado = Nothing
		Me._noTanque = Nothing
		Me._qtLitros = Nothing
		Me._noCheckSum = Nothing
	End Sub

	Public Function FoiAtualizado() As Boolean
    Return _icFoiAtualizado
  End Function

  Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
    Me._BDados = BDados
  End Sub

  Friend Sub _consultar()
		' An Int32 compared with Nothing is compared with zero, so a key of 0 in any of the three
		' codes counts as missing; for example CdMedidorDeTanque = 0 throws before any database
		' call.
		If Me.CdMedicaoDeTanque = Nothing OrElse Me.CdMedidorDeTanque = Nothing OrElse Me.CdPessoaUsuaria = Nothing Then
			Throw New Exception("Erro na consulta da MedicaoDeTanque, não foi informado o código para pesquisa")
		End If

    Dim dalFabrica As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
    Dim dr As Common.DbDataReader = Nothing
    Try

      dr = dalFabrica._consultar(Me.BDados, Me.CdMedicaoDeTanque, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)
      ' Only the first row is read, and if none comes back the object keeps its current values. A
      ' DBNull column becomes the type default through the setter, so loaded values also pass
      ' through the change tracking.
      If dr.Read Then
        If (dr("Cd_MedicaoDeTanque") Is System.DBNull.Value) = False Then
          Me.CdMedicaoDeTanque = dr("Cd_MedicaoDeTanque")
        Else
          Me.CdMedicaoDeTanque = Nothing
        End If
        If (dr("Cd_MedidorDeTanque") Is System.DBNull.Value) = False Then
          Me.CdMedidorDeTanque = dr("Cd_MedidorDeTanque")
        Else
          Me.CdMedidorDeTanque = Nothing
        End If
        If (dr("Cd_PessoaUsuaria") Is System.DBNull.Value) = False Then
          Me.CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
        Else
          Me.CdPessoaUsuaria = Nothing
        End If
        If (dr("Dt_MedicaoDoTanque") Is System.DBNull.Value) = False Then
          Me.DtMedicaoDoTanque = dr("Dt_MedicaoDoTanque")
        Else
          Me.DtMedicaoDoTanque = Nothing
        End If
        If (dr("Ic_RecebendoProduto") Is System.DBNull.Value) = False Then
          Me.IcRecebendoProduto = dr("Ic_RecebendoProduto")
        Else
          Me.IcRecebendoProduto = Nothing
        End If
        If (dr("Ic_Sincronizado") Is System.DBNull.Value) = False Then
          Me.IcSincronizado = dr("Ic_Sincronizado")
        Else
          Me.IcSincronizado = Nothing
        End If
        If (dr("No_Tanque") Is System.DBNull.Value) = False Then
          Me.NoTanque = dr("No_Tanque")
        Else
          Me.NoTanque = Nothing
        End If
        If (dr("Qt_Litros") Is System.DBNull.Value) = False Then
          Me.QtLitros = dr("Qt_Litros")
        Else
          Me.QtLitros = Nothing
        End If
        If (dr("No_CheckSum") Is System.DBNull.Value) = False Then
          NoCheckSum = dr("No_CheckSum")
        Else
          NoCheckSum = 0
        End If

      End If
      ' Runs even when no row was read, so after a load FoiAtualizado reports False until a setter
      ' changes a value.
      _icFoiAtualizado = False
    Catch Ex As Exception
      Throw Ex
    Finally
      ' The reader is closed whether the load completed or threw.
      If Not (dr Is Nothing) Then
        dr.Close()
      End If
    End Try
	End Sub

	Friend Sub _salvar()
    Try
      ' Without an explicit Incluir or Alterar mode, the presence of the key in the database
      ' decides. On that path _validar skips the checksum test, since that test runs only for
      ' TipoEdicao.Alterar.
      If NoEdicaoObjeto = TipoEdicao.Incluir Then
        _incluir()
      ElseIf NoEdicaoObjeto = TipoEdicao.Alterar Then
        _alterar()
      Else
        Dim dalFabrica As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
        Dim icExiste As Boolean = dalFabrica._existe(Me.BDados, Me.CdMedicaoDeTanque, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)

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

	Friend Function _incluir() As Int32
    Try
      Dim dalFabrica As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
      ' A zero code means there is no identifier yet, so the DAL supplies one before validation
      ' and the insert; a code already set is kept as given.
      If Me.CdMedicaoDeTanque = 0 Then
        Me.CdMedicaoDeTanque = _consultarIdentificadorMedicaoDeTanque(dalFabrica)
      End If
      _validar()
      dalFabrica._incluir(Me.BDados, Me)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

	Friend Function _alterar()
    Try
      _validar()
      Dim dalFabrica As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
      ' Skips the write when the stored row already holds the same eight data values, so saving
      ' unchanged data costs a read but no update.
      If _registroFoiAlterado() Then
        dalFabrica._alterar(Me.BDados, Me)
      End If
    Catch Ex As Exception
      Throw Ex
    End Try
  End Function

	Friend Sub _excluir()
    Try
      Dim dalFabrica As IMedicaoDeTanqueDAL = FabricaDeDados.FabricarMedicaoDeTanqueDAL()
      dalFabrica._excluir(Me.BDados, Me.CdMedicaoDeTanque, Me.CdMedidorDeTanque, Me.CdPessoaUsuaria)
    Catch Ex As Exception
      Throw Ex
    End Try
  End Sub

	Friend Function _registroFoiAlterado() As Boolean
    ' Reloads a copy by the current keys rather than reloading this object, so the caller's values
    ' survive for the comparison. If the keys find no row, the copy keeps the copied values and
    ' compares equal.
    Dim obj = Me._clonarObjeto()
    obj._consultar()
    Return Not Me._objetoEIgual(obj)
  End Function

  Friend Function _clonarObjeto() As MedicaoDeTanqueBO
    Dim obj As MedicaoDeTanqueBO = New MedicaoDeTanqueBO(Me.BDados)
    With obj
			.CdMedicaoDeTanque = Me.CdMedicaoDeTanque
			.CdMedidorDeTanque = Me.CdMedidorDeTanque
			.CdPessoaUsuaria = Me.CdPessoaUsuaria
			.DtMedicaoDoTanque = Me.DtMedicaoDoTanque
			.IcRecebendoProduto = Me.IcRecebendoProduto
			.IcSincronizado = Me.IcSincronizado
			.NoTanque = Me.NoTanque
			.QtLitros = Me.QtLitros
    End With
    Return obj
  End Function

	Friend Function _objetoEIgual(MedicaoDeTanqueBO As MedicaoDeTanqueBO) As Boolean
    With MedicaoDeTanqueBO
			' Compares only the eight data fields. NoCheckSum is left out, so a row that differs
			' only in checksum counts as equal.
			If Not (.CdMedicaoDeTanque = Me.CdMedicaoDeTanque) Then Return False
			If Not (.CdMedidorDeTanque = Me.CdMedidorDeTanque) Then Return False
			If Not (.CdPessoaUsuaria = Me.CdPessoaUsuaria) Then Return False
			If Not (.DtMedicaoDoTanque = Me.DtMedicaoDoTanque) Then Return False
			If Not (.IcRecebendoProduto = Me.IcRecebendoProduto) Then Return False
			If Not (.IcSincronizado = Me.IcSincronizado) Then Return False
			If Not (.NoTanque = Me.NoTanque) Then Return False
			If Not (.QtLitros = Me.QtLitros) Then Return False

    End With
    Return True
  End Function

  Private Function _consultarIdentificadorMedicaoDeTanque(ByRef dal As IMedicaoDeTanqueDAL) As Int32
    Return dal._consultarIdentificador(Me.BDados)
  End Function

  Private Sub _validar()
    Dim dalMedidaTanque As IMedidaTanqueDAL = FabricaDeDados.FabricarMedidaTanqueDAL()
    Dim listaRegraDeNegocioVO As New List(Of ExceptionValidacaoVO)
    Dim icTemErro As Boolean = False

    ' During synchronisation all validation is skipped, including the checksum test.
    If IcSincronizando Then Exit Sub

    If Me.NoEdicaoObjeto = TipoEdicao.Alterar Then
      Dim objBanco As MedicaoDeTanqueBO = Me._clonarObjeto()
      objBanco._consultar()
      ' The checksum loaded earlier must still match the one stored now. Example: the object was
      ' loaded with NoCheckSum 7 and another writer has since stored 8, so the update is refused
      ' with a message under CdMedidaDeTanque.
      If objBanco.NoCheckSum <> Me.NoCheckSum Then
        listaRegraDeNegocioVO.Add(New ExceptionValidacaoVO("CdMedidaDeTanque", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
        icTemErro = True
      End If
    End If

    ' Errors are gathered in listaRegraDeNegocioVO and thrown together in one
    ' ErroValidacaoException.
    If icTemErro Then
      Throw New ErroValidacaoException(String.Format("Erro na validação da Medida De Tanque"), Nothing, listaRegraDeNegocioVO)
    End If
  End Sub
#End Region

End Class
