' Holds one ECF document type record in memory and loads, inserts, updates or deletes it through a
' DAL from FabricaDeDados. Each call uses the BancoDeDados handle kept in _BDados. The data
' setters raise a dirty flag only on a real change, and _consultar clears it after loading.
' _salvar chooses insert or update from NoEdicaoObjeto or from the DAL's existence check, and both
' paths validate first. An update is sent only when a reloaded clone differs, and in Alterar mode
' a checksum mismatch blocks it.
Imports BriviLio.Valor.Comum

Public Class TipoDocumentoECFBO
	Private _cdTipoDocumentoECF As Int32
	Private _icSincronizado As Boolean								
	Private _nmTipoDocumentoECF As String								
	 Private _noCheckSum As Int32
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	 ''' <summary>
	 ''' Dirty flag: raised by the data setters and reset only by _consultar; Limpar does not touch
	 ''' it.
	 ''' </summary>
	 Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Int32
	''' <summary>
	''' Friend constructor; every DAL call later uses this handle until DefinirBDados swaps it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados) 
		Me._BDados = BDados
	End Sub

	Public Property CdTipoDocumentoECF() As Int32
		Get
			Return Me._cdTipoDocumentoECF			
		End Get
		Set(ByVal value As Int32)
			' Only a differing value raises the dirty flag.
			If Me._cdTipoDocumentoECF <> value Then
				Me._cdTipoDocumentoECF = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property IcSincronizado() As Boolean
		Get
			Return Me._icSincronizado			
		End Get
		Set(ByVal value As Boolean)
			If Me._icSincronizado <> value Then
				Me._icSincronizado = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property NmTipoDocumentoECF() As String
		Get
			Return Me._nmTipoDocumentoECF			
		End Get
		Set(ByVal value As String)
			' Under VB string comparison Nothing equals String.Empty, so that swap is not treated
			' as a change.
			If Me._nmTipoDocumentoECF <> value Then
				_nmTipoDocumentoECF = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  
	''' <summary>
	''' Setting the checksum never raises the dirty flag.
	''' </summary>
	Public Property NoCheckSum() As Int32
		Get
			Return Me._noCheckSum
		End Get
		Set(ByVal value As Int32)
			Me._noCheckSum = value
		End Set
	End Property

	''' <summary>
	''' Selects the path in _salvar; Alterar also turns on the checksum check in _validar.
	''' </summary>
	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property
	Public Property IcSincronizando() As Boolean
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

	''' <summary>
	''' Writes the backing fields directly, keeping the dirty flag, edit mode and handle.
	''' </summary>
	Public Sub Limpar()
		_cdTipoDocumentoECF = 0
        _icSincronizado = False
		_nmTipoDocumentoECF = String.Empty
		_noCheckSum = 0
	End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub


#Region "Persistencia"
	''' <summary>
	''' Loads the row for CdTipoDocumentoECF; a code of 0 throws before any DAL call.
	''' </summary>
	Friend Sub _consultar() 
        If (Me.CdTipoDocumentoECF = 0) Then
            Throw New Exception("Erro na consulta da TipoDocumentoECF, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarTipoDocumentoEcfDAL()
		Dim leitor As Data.Common.DbDataReader = Nothing
		Try
			leitor = dal._consultar(Me.BDados, Me.CdTipoDocumentoECF)
			' Only the first row is read; with no row the fields are left as they were, but the
			' flag is still cleared.
			If leitor.Read() Then
				'obter codigo
				If leitor.Item("Cd_TipoDocumentoECF") IsNot DBNull.Value Then	
					' Each column goes through its setter, falling back to 0, False or
					' String.Empty when it is DBNull.
					Me.CdTipoDocumentoECF = CType(leitor.Item("Cd_TipoDocumentoECF"), Int32)
				Else
					Me.CdTipoDocumentoECF = 0
				End If
				'obter Ic_Sincronizado
				If leitor.Item("Ic_Sincronizado") IsNot DBNull.Value Then	
					Me.IcSincronizado = CType(leitor.Item("Ic_Sincronizado"), Boolean)
				Else
					Me.IcSincronizado = False
				End If
				'obter Nm_TipoDocumentoECF
				If leitor.Item("Nm_TipoDocumentoECF") IsNot DBNull.Value Then	
					Me.NmTipoDocumentoECF = CType(leitor.Item("Nm_TipoDocumentoECF"), String)
				Else
					Me.NmTipoDocumentoECF = String.Empty
				End If
				'obter codigo check sum
				If leitor.Item("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CType(leitor.Item("No_CheckSum"), Int32)
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' Cancels the dirty marks set by the setters while loading.
			Me._icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on success or failure; it is Nothing if the DAL call threw.
			If leitor IsNot Nothing Then
				leitor.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar() 
		Try
			' Any mode other than Incluir or Alterar uses the DAL's existence check, and on that
			' path _validar skips the checksum check.
			If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				Me._alterar()
			Else
				Dim dal = FabricaDeDados.FabricarTipoDocumentoEcfDAL()
				If dal._existe(Me.BDados, Me.CdTipoDocumentoECF) Then
					Me._alterar()
				Else
					Me._incluir()
				End If
			End If
		Catch ex As Exception				
			Throw ex
		End Try
	End Sub

	Friend Function _incluir() As Int32
		Dim retorno As Int32
		Try
			Dim dal = FabricaDeDados.FabricarTipoDocumentoEcfDAL()
            ' Validation comes first, so a failing object never reaches dal._incluir.
            Me._validar()
            dal._incluir(Me.BDados, Me)
		Catch ex As Exception
			Throw ex
		End Try
		Return retorno
	End Function

	Friend Function _alterar()
		Try
            Me._validar()
			Dim dal = FabricaDeDados.FabricarTipoDocumentoEcfDAL()
            ' Writes only when the stored row differs from the in-memory values.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
            Dim dal = FabricaDeDados.FabricarTipoDocumentoEcfDAL()
            dal._excluir(Me.BDados, Me.CdTipoDocumentoECF)						
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

    ''' <summary>
    ''' A clone with the same code is reloaded, so this object's edits are not overwritten; if no
    ''' row exists, the clone keeps the copied values and compares equal.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim boSelecao As TipoDocumentoECFBO = _clonarObjeto()
        boSelecao._consultar()
        Return Not (Me._objetoEIgual(boSelecao))
    End Function

    ''' <summary>
    ''' Copies exactly the fields that _objetoEIgual compares.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoDocumentoECFBO
        Dim retorno As New TipoDocumentoECFBO(Me.BDados)
        With retorno
            .CdTipoDocumentoECF = Me.CdTipoDocumentoECF
            .IcSincronizado = Me.IcSincronizado
            .NmTipoDocumentoECF = Me.NmTipoDocumentoECF
        End With
        Return retorno
    End Function

    ''' <summary>
    ''' Returns False at the first differing field among code, synchronized flag and name.
    ''' </summary>
    Friend Function _objetoEIgual(TipoDocumentoECFBO As TipoDocumentoECFBO) As Boolean
        With TipoDocumentoECFBO
                If .CdTipoDocumentoECF <> Me.CdTipoDocumentoECF Then
                    Return False
                End If
                If .IcSincronizado <> Me.IcSincronizado Then
                    Return False
                End If
                If .NmTipoDocumentoECF <> Me.NmTipoDocumentoECF Then
                    Return False
                End If
        End With
        Return True
    End Function

	Private Function _consultarIdentificadorTipoDocumentoECF(ByRef dal As ITipoDocumentoECFDAL) As Int32
		Dim retorno As Int32
		retorno = dal._consultarIdentificador(Me.BDados)
		Return retorno
	End Function
#End Region
			
#Region "Validacao"

    ''' <summary>
    ''' Collects failures and throws a single ErroValidacaoException; when IcSincronizando is True,
    ''' nothing is checked.
    ''' </summary>
    Private Sub _validar()
        Dim DAL = FabricaDeDados.FabricarTipoDocumentoECFDAL()
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim ehInvalido As Boolean = False
        If Me.IcSincronizando Then
            Return
        Else
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                ' Example: loaded with checksum 5 while the stored row now reports 6, so the
                ' change is refused until the record is read again.
                If DAL._obterNoCheckSum(Me.BDados, Me.CdTipoDocumentoECF) <> Me.NoCheckSum Then
                    excecoes.Add(New ExceptionValidacaoVO("CdTipoDocumentoECF", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    ehInvalido = True
                End If
            End If
            ' A zero code is reported as required, alongside any checksum error.
            If (Me.CdTipoDocumentoECF = 0) Then
                excecoes.Add(New ExceptionValidacaoVO("CdTipoDocumentoECF", "Obrigatório"))
                ehInvalido = True
            End If
        End If


		If ehInvalido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Documento ECF {0}", Me.CdTipoDocumentoECF.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region
End Class
