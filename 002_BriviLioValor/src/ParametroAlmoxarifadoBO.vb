''' <summary>
''' Keeps one user's set of six warehouse codes with matching names, plus a sync flag and a
''' checksum, and loads, saves or deletes that set through an IParametroAlmoxarifadoDAL taken from
''' FabricaDeDados. Property setters raise a shared changed flag only when a value really differs,
''' and _consultar clears that flag after loading a row. _salvar chooses insert or update from
''' NoEdicaoObjeto, and asks the DAL whether the row exists when the mode is neither. An update is
''' written only when a freshly loaded clone differs in the eight code fields. In update mode,
''' _validar refuses the save when the stored checksum no longer matches the one held here.
''' </summary>
Public Class ParametroAlmoxarifadoBO
	
	#Region "Atributos"
	Private _conexao As Data.Common.DbConnection
       Private _cdAlmoxarifadoCompraInsumo As Int32
	Private _cdAlmoxarifadoCompraRevenda As Int32
	Private _cdAlmoxarifadoEntradaProducao As Int32
	Private _cdAlmoxarifadoSaidaInsumoProducao As Int32
	Private _cdAlmoxarifadoVendaCfOuNfce As Int32
	Private _cdAlmoxarifadoVendaNfe As Int32
       Private _cdPessoaUsuaria As Int32
       Private _icSincronizado As Int32
       Private _nmAlmoxarifadoCompraInsumo As String
       Private _nmAlmoxarifadoCompraRevenda As String
       Private _nmAlmoxarifadoEntradaProducao As String
       Private _nmAlmoxarifadoSaidaInsumoProducao As String
       Private _nmAlmoxarifadoVendaCfOuNfce As String
       Private _nmAlmoxarifadoVendaNfe As String
	''' <summary>
	''' Filled by _consultar from No_CheckSum. In ALTERACAO mode _validar compares it with the
	''' stored value before any update is allowed.
	''' </summary>
	Private _noCheckSum As Int32
	''' <summary>
	''' Edit mode. It decides the route taken in _salvar and whether _validar runs the checksum
	''' comparison.
	''' </summary>
	Private _noEdicaoObjeto As Comum.Enumerador.TipoEdicao
	''' <summary>
	''' When True, _validar returns before any check, so the checksum comparison is skipped.
	''' </summary>
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados

	''' <summary>
	''' Only stores the database handle and loads no field. Callers set CdPessoaUsuaria and call
	''' _consultar to fill the object.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub
	#End Region

	#Region "Propriedades"

       Public Property CdAlmoxarifadoCompraInsumo As Int32
           Get
               Return _cdAlmoxarifadoCompraInsumo
           End Get
           Set(ByVal value As Int32)
               ' The flag is raised only on a real change, so assigning 3 over an existing 3
               ' leaves FoiAtualizado as it was.
               If Not _cdAlmoxarifadoCompraInsumo = value Then
                   _cdAlmoxarifadoCompraInsumo = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdAlmoxarifadoCompraRevenda As Int32
           Get
               Return _cdAlmoxarifadoCompraRevenda
           End Get
           Set(ByVal value As Int32)
               If Not _cdAlmoxarifadoCompraRevenda = value Then
                   _cdAlmoxarifadoCompraRevenda = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdAlmoxarifadoEntradaProducao As Int32
           Get
               Return _cdAlmoxarifadoEntradaProducao
           End Get
           Set(ByVal value As Int32)
               If Not _cdAlmoxarifadoEntradaProducao = value Then
                   _cdAlmoxarifadoEntradaProducao = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdAlmoxarifadoSaidaInsumoProducao As Int32
           Get
               Return _cdAlmoxarifadoSaidaInsumoProducao
           End Get
           Set(ByVal value As Int32)
               If Not _cdAlmoxarifadoSaidaInsumoProducao = value Then
                   _cdAlmoxarifadoSaidaInsumoProducao = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdAlmoxarifadoVendaCfOuNfce As Int32
           Get
               Return _cdAlmoxarifadoVendaCfOuNfce
           End Get
           Set(ByVal value As Int32)
               If Not _cdAlmoxarifadoVendaCfOuNfce = value Then
                   _cdAlmoxarifadoVendaCfOuNfce = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdAlmoxarifadoVendaNfe As Int32
           Get
               Return _cdAlmoxarifadoVendaNfe
           End Get
           Set(ByVal value As Int32)
               If Not _cdAlmoxarifadoVendaNfe = value Then
                   _cdAlmoxarifadoVendaNfe = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property CdPessoaUsuaria As Int32
           Get
               Return _cdPessoaUsuaria
           End Get
           Set(ByVal value As Int32)
               If Not _cdPessoaUsuaria = value Then
                   _cdPessoaUsuaria = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property IcSincronizado As Int32
           Get
               Return _icSincronizado
           End Get
           Set(ByVal value As Int32)
               If Not _icSincronizado = value Then
                   _icSincronizado = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoCompraInsumo As String
           Get
               Return _nmAlmoxarifadoCompraInsumo
           End Get
           Set(ByVal value As String)
               ' Visual Basic string "=" treats Nothing and String.Empty as equal, so replacing a
               ' Nothing name with an empty string does not raise the flag.
               If Not _nmAlmoxarifadoCompraInsumo = value Then
                   _nmAlmoxarifadoCompraInsumo = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoCompraRevenda As String
           Get
               Return _nmAlmoxarifadoCompraRevenda
           End Get
           Set(ByVal value As String)
               If Not _nmAlmoxarifadoCompraRevenda = value Then
                   _nmAlmoxarifadoCompraRevenda = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoEntradaProducao As String
           Get
               Return _nmAlmoxarifadoEntradaProducao
           End Get
           Set(ByVal value As String)
               If Not _nmAlmoxarifadoEntradaProducao = value Then
                   _nmAlmoxarifadoEntradaProducao = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoSaidaInsumoProducao As String
           Get
               Return _nmAlmoxarifadoSaidaInsumoProducao
           End Get
           Set(ByVal value As String)
               If Not _nmAlmoxarifadoSaidaInsumoProducao = value Then
                   _nmAlmoxarifadoSaidaInsumoProducao = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoVendaCfOuNfce As String
           Get
               Return _nmAlmoxarifadoVendaCfOuNfce
           End Get
           Set(ByVal value As String)
               If Not _nmAlmoxarifadoVendaCfOuNfce = value Then
                   _nmAlmoxarifadoVendaCfOuNfce = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property

       Public Property NmAlmoxarifadoVendaNfe As String
           Get
               Return _nmAlmoxarifadoVendaNfe
           End Get
           Set(ByVal value As String)
               If Not _nmAlmoxarifadoVendaNfe = value Then
                   _nmAlmoxarifadoVendaNfe = value
                   _icFoiAtualizado = True
               End If
           End Set
       End Property


	''' <summary>
	''' This setter, and those of NoEdicaoObjeto and IcSincronizando, never touch the changed flag,
	''' so changing them alone leaves FoiAtualizado False.
	''' </summary>
	Public Property NoCheckSum As Int32
		Set (ByVal value As Int32)
			_noCheckSum = value
		End Set
		Get
			Return _noCheckSum
		End Get
	End Property

	Public Property NoEdicaoObjeto As Comum.Enumerador.TipoEdicao
		Set (ByVal value As Comum.Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
		Get
			Return _noEdicaoObjeto
		End Get
	End Property

	Public Property IcSincronizando As Boolean
		Set (ByVal value As Boolean)
			_icSincronizando = value
		End Set
		Get
			Return _icSincronizando
		End Get
	End Property

        
	''' <summary>
	''' Every DAL call in this class passes this handle, including the calls made by clones built in
	''' _clonarObjeto.
	''' </summary>
	Public ReadOnly Property BDados As BancoDeDados
		Get
			Return _BDados
		End Get
       End Property

	''' <summary>
	''' Writes the fields directly rather than through the setters, so the changed flag is not
	''' raised. NoEdicaoObjeto, IcSincronizando, BDados and the flag itself keep their current
	''' values.
	''' </summary>
	Public Sub Limpar()
           _cdAlmoxarifadoCompraInsumo = 0
           _cdAlmoxarifadoCompraRevenda = 0
           _cdAlmoxarifadoEntradaProducao = 0
           _cdAlmoxarifadoSaidaInsumoProducao = 0
           _cdAlmoxarifadoVendaCfOuNfce = 0
           _cdAlmoxarifadoVendaNfe = 0
           _cdPessoaUsuaria = 0
           _icSincronizado = 0
           _nmAlmoxarifadoCompraInsumo = String.Empty
           _nmAlmoxarifadoCompraRevenda = String.Empty
           _nmAlmoxarifadoEntradaProducao = String.Empty
           _nmAlmoxarifadoSaidaInsumoProducao = String.Empty
           _nmAlmoxarifadoVendaCfOuNfce = String.Empty
           _nmAlmoxarifadoVendaNfe = String.Empty
		_noCheckSum = 0
	End Sub
	#End Region

	#Region "Métodos de apoio"

       ''' <summary>
       ''' Shared by every data setter. For a Boolean, Nothing means False, and the only place that
       ''' resets it is the end of _consultar.
       ''' </summary>
       Dim _icFoiAtualizado As Boolean = Nothing
       Public Function FoiAtualizado() As Boolean
           Return _icFoiAtualizado
       End Function

	''' <summary>
	''' Replaces the handle for all later DAL calls on this object. Clones made afterwards inherit
	''' the new handle.
	''' </summary>
	Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
		_BDados = BDados
	End Sub

	#End Region


	#Region "Métodos CRUD"

	Friend Sub _consultar()
		' CdPessoaUsuaria is the only search key, so zero is rejected before any database access.
		If CdPessoaUsuaria = 0 Then 
               Throw New Exception("Erro na consulta da ParametroAlmoxarifado, não foi informado o código para pesquisa") 
		End If

           Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL()

           Dim dr As Data.Common.DbDataReader = Nothing
		Try
			' Only the user-code argument is filled and every other filter is passed as Nothing,
			' so the lookup depends on CdPessoaUsuaria alone.
			dr = dal._consultar(BDados, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, CdPessoaUsuaria, Nothing)

			' Only the first row is read. If there is none, every property keeps its previous
			' value, and the flag is still cleared below.
			If dr.Read() Then

                   ' A DBNull code becomes Nothing, which is 0 for Int32. Names fall back to
                   ' String.Empty and the checksum to 0. These assignments go through the setters,
                   ' so they raise the flag while loading.
                   If Not dr("Cd_AlmoxarifadoCompraInsumo") Is DBNull.Value Then CdAlmoxarifadoCompraInsumo = dr("Cd_AlmoxarifadoCompraInsumo") Else CdAlmoxarifadoCompraInsumo = Nothing
                   If Not dr("Cd_AlmoxarifadoCompraRevenda") Is DBNull.Value Then CdAlmoxarifadoCompraRevenda = dr("Cd_AlmoxarifadoCompraRevenda") Else CdAlmoxarifadoCompraRevenda = Nothing
                   If Not dr("Cd_AlmoxarifadoEntradaProducao") Is DBNull.Value Then CdAlmoxarifadoEntradaProducao = dr("Cd_AlmoxarifadoEntradaProducao") Else CdAlmoxarifadoEntradaProducao = Nothing
                   If Not dr("Cd_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then CdAlmoxarifadoSaidaInsumoProducao = dr("Cd_AlmoxarifadoSaidaInsumoProducao") Else CdAlmoxarifadoSaidaInsumoProducao = Nothing
                   If Not dr("Cd_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then CdAlmoxarifadoVendaCfOuNfce = dr("Cd_AlmoxarifadoVendaCfOuNfce") Else CdAlmoxarifadoVendaCfOuNfce = Nothing
                   If Not dr("Cd_AlmoxarifadoVendaNfe") Is DBNull.Value Then CdAlmoxarifadoVendaNfe = dr("Cd_AlmoxarifadoVendaNfe") Else CdAlmoxarifadoVendaNfe = Nothing
                   If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else CdPessoaUsuaria = Nothing
                   If Not dr("Ic_Sincronizado") Is DBNull.Value Then IcSincronizado = dr("Ic_Sincronizado") Else IcSincronizado = Nothing
                   If Not dr("Nm_AlmoxarifadoCompraInsumo") Is DBNull.Value Then NmAlmoxarifadoCompraInsumo = dr("Nm_AlmoxarifadoCompraInsumo") Else NmAlmoxarifadoCompraInsumo = String.Empty
                   If Not dr("Nm_AlmoxarifadoCompraRevenda") Is DBNull.Value Then NmAlmoxarifadoCompraRevenda = dr("Nm_AlmoxarifadoCompraRevenda") Else NmAlmoxarifadoCompraRevenda = String.Empty
                   If Not dr("Nm_AlmoxarifadoEntradaProducao") Is DBNull.Value Then NmAlmoxarifadoEntradaProducao = dr("Nm_AlmoxarifadoEntradaProducao") Else NmAlmoxarifadoEntradaProducao = String.Empty
                   If Not dr("Nm_AlmoxarifadoSaidaInsumoProducao") Is DBNull.Value Then NmAlmoxarifadoSaidaInsumoProducao = dr("Nm_AlmoxarifadoSaidaInsumoProducao") Else NmAlmoxarifadoSaidaInsumoProducao = String.Empty
                   If Not dr("Nm_AlmoxarifadoVendaCfOuNfce") Is DBNull.Value Then NmAlmoxarifadoVendaCfOuNfce = dr("Nm_AlmoxarifadoVendaCfOuNfce") Else NmAlmoxarifadoVendaCfOuNfce = String.Empty
                   If Not dr("Nm_AlmoxarifadoVendaNfe") Is DBNull.Value Then NmAlmoxarifadoVendaNfe = dr("Nm_AlmoxarifadoVendaNfe") Else NmAlmoxarifadoVendaNfe = String.Empty
                   If Not dr("No_CheckSum") Is DBNull.Value Then NoCheckSum = dr("No_CheckSum") Else NoCheckSum = 0
               End If
               ' Clears the flag raised by the assignments above, so an object that was just
               ' loaded reports FoiAtualizado as False.
               _icFoiAtualizado = Nothing
		Catch ex As Exception
			Throw ex
		Finally
               ' Runs on success and on failure. dr stays Nothing when the DAL call itself threw,
               ' hence the check.
               If Not dr Is Nothing Then dr.Close()
		End Try
	End Sub

	Friend Sub _salvar()
		Try
               ' An explicit mode decides the path directly, with no existence check.
               If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.INCLUCAO Then
                   _incluir()
               ElseIf NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
                   _alterar()
               Else
                   ' With no explicit mode, the existence check picks the path. NoEdicaoObjeto is
                   ' not ALTERACAO here, so an update reached this way skips the checksum
                   ' comparison in _validar.
                   Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
                   If dal._existe(BDados, CdPessoaUsuaria) Then _alterar() Else _incluir()
               End If

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Int32
		Try
               Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
               ' The checksum check runs only in ALTERACAO mode, so validation on this path adds
               ' no errors.
               _validar()
               dal._incluir(BDados, Me)

		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Function _alterar()
		Try
			' Validation comes first, so a stale checksum throws before any read or write is made.
			_validar()

               Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
               ' The comparison reloads the stored row. When the eight code fields already match
               ' it, no update is sent.
               If _registroFoiAlterado() Then dal._alterar(BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	''' <summary>
	''' Deletes by user code only; no other field is consulted.
	''' </summary>
	Friend Sub _excluir()
		Try
               Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL
               dal._excluir(BDados, CdPessoaUsuaria)
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	#End Region

	#Region "Métodos de comparação"

	Friend Function _registroFoiAlterado() As Boolean

           ' The clone starts from this object's code fields and the same BDados, so its reload
           ' hits the same database.
           Dim CnsParametroAlmoxarifado As ParametroAlmoxarifadoBO = _clonarObjeto()
           ' Overwrites the clone with the stored row. If no row exists for the user, the clone
           ' keeps the copied values, compares equal, and the result is False.
           CnsParametroAlmoxarifado._consultar()
           ' Names and the checksum are not compared. An edit that only changes a name yields
           ' False, and _alterar writes nothing.
           Return Not _objetoEIgual(CnsParametroAlmoxarifado)

	End Function

	''' <summary>
	''' Copies the eight code fields through the setters. Names, checksum, edit mode and the sync
	''' flag are left at their defaults in the copy.
	''' </summary>
	Friend Function _clonarObjeto() As ParametroAlmoxarifadoBO

           Dim novoObjeto As New ParametroAlmoxarifadoBO(BDados)

		With novoObjeto
               .CdAlmoxarifadoCompraInsumo = CdAlmoxarifadoCompraInsumo
               .CdAlmoxarifadoCompraRevenda = CdAlmoxarifadoCompraRevenda
               .CdAlmoxarifadoEntradaProducao = CdAlmoxarifadoEntradaProducao
               .CdAlmoxarifadoSaidaInsumoProducao = CdAlmoxarifadoSaidaInsumoProducao
               .CdAlmoxarifadoVendaCfOuNfce = CdAlmoxarifadoVendaCfOuNfce
               .CdAlmoxarifadoVendaNfe = CdAlmoxarifadoVendaNfe
               .CdPessoaUsuaria = CdPessoaUsuaria
               .IcSincronizado = IcSincronizado
		End With

		Return novoObjeto
	End Function

	''' <summary>
	''' Compares field by field and returns False at the first difference. For example, a
	''' CdAlmoxarifadoVendaNfe of 4 against 5 stops there.
	''' </summary>
	Friend Function _objetoEIgual(ParametroAlmoxarifadoBO As ParametroAlmoxarifadoBO) As Boolean
		With ParametroAlmoxarifadoBO
               If Not .CdAlmoxarifadoCompraInsumo = CdAlmoxarifadoCompraInsumo Then Return False
               If Not .CdAlmoxarifadoCompraRevenda = CdAlmoxarifadoCompraRevenda Then Return False
               If Not .CdAlmoxarifadoEntradaProducao = CdAlmoxarifadoEntradaProducao Then Return False
               If Not .CdAlmoxarifadoSaidaInsumoProducao = CdAlmoxarifadoSaidaInsumoProducao Then Return False
               If Not .CdAlmoxarifadoVendaCfOuNfce = CdAlmoxarifadoVendaCfOuNfce Then Return False
               If Not .CdAlmoxarifadoVendaNfe = CdAlmoxarifadoVendaNfe Then Return False
               If Not .CdPessoaUsuaria = CdPessoaUsuaria Then Return False
               If Not .IcSincronizado = IcSincronizado Then Return False
		End With

           Return True
	End Function

	''' <summary>
	''' Returns whatever identifier the DAL reports for the current BDados, using the DAL instance
	''' the caller passes in.
	''' </summary>
	Private Function _consultarIdentificadorParametroAlmoxarifado(ByRef dal As IParametroAlmoxarifadoDAL) As Integer
           Return dal._consultarIdentificador(BDados)
	End Function

	Private Sub _validar()
           ' The DAL is created before the sync check, so it is built even when validation exits
           ' early.
           Dim dal As IParametroAlmoxarifadoDAL = FabricaDeDados.FabricarParametroAlmoxarifadoDAL()
		Dim mensagensErro As New List(Of ExceptionValidacaoVO)
		Dim erro As Boolean = False

		' During synchronisation no rule is checked and nothing can be thrown.
		If IcSincronizando Then Exit Sub
		
		Dim noCheckSumVerificacao As Integer

		' Optimistic check: if _consultar loaded a checksum of 5 and the stored value is now 6,
		' the save is refused and a fresh query is needed.
		If NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.ALTERACAO Then
			noCheckSumVerificacao = dal._obterNoCheckSum(BDados, CdPessoaUsuaria)
			If noCheckSumVerificacao <> NoCheckSum Then
				mensagensErro.Add(New ExceptionValidacaoVO("CdParametroAlmoxarifado", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
				erro = True
			End If
		End If


		' Messages are collected first and thrown together. The checksum mismatch is the only rule
		' that can set erro.
		If erro Then
               ' The message carries the user code, so for user 7 it reads "Erro na validação da
               ' 7", and the collected messages travel with the exception.
               Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", CdPessoaUsuaria.ToString), Nothing, mensagensErro)
		End If
       End Sub
	#End Region
End Class
