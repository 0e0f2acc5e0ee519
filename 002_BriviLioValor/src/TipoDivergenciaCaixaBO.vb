' Holds one cash-divergence type record in memory and moves it to and from the database through a
' DAL obtained from FabricaDeDados. Every DAL call passes the BancoDeDados handle given to the
' constructor or to DefinirBDados. The data setters mark the object as changed only when a value
' really differs, and _consultar clears that mark after loading, so FoiAtualizado reports edits
' made since the last load. _salvar routes to _incluir or _alterar, and both run _validar first.
' An update is sent only when a reloaded clone differs from the in-memory values, and in Alterar
' mode it is blocked when the stored checksum no longer matches NoCheckSum.
Imports BriviLio.Valor.Comum

Public Class TipoDivergenciaCaixaBO
	Private _cdTipoDivergenciaCaixa As Int32
	Private _dsDivergenciaCaixa As String
	Private _icSincronizado As Boolean								
	Private _noNaturezaDivergencia As Int32
	Private _dsNaturezaDivergencia As String								
	 ''' <summary>
	 ''' Checksum read together with the row; _validar compares it with the stored value to reject
	 ''' an edit based on an outdated load.
	 ''' </summary>
	 Private _noCheckSum As Int32
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	 ''' <summary>
	 ''' Dirty flag: raised by the data setters on a real change and reset only by _consultar;
	 ''' Limpar writes the backing fields directly and leaves it as it is.
	 ''' </summary>
	 Private _icFoiAtualizado As Boolean = False
	Private _idConexaoCarregada As Int32
	''' <summary>
	''' Friend constructor, so instances are created only inside this assembly; every later DAL call
	''' uses the handle stored here.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados) 
		Me._BDados = BDados
	End Sub

	Public Property CdTipoDivergenciaCaixa() As Int32
		Get
			Return Me._cdTipoDivergenciaCaixa			
		End Get
		Set(ByVal value As Int32)
			' Only a differing value marks the object as changed; assigning the same code again
			' leaves the dirty flag untouched.
			If Me._cdTipoDivergenciaCaixa <> value Then
				Me._cdTipoDivergenciaCaixa = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property DsDivergenciaCaixa() As String
		Get
			Return Me._dsDivergenciaCaixa			
		End Get
		Set(ByVal value As String)
			' VB string comparison treats Nothing and String.Empty as equal, so replacing one with
			' the other does not mark the object as changed.
			If Me._dsDivergenciaCaixa <> value Then
				Me._dsDivergenciaCaixa = value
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
  	Public Property NoNaturezaDivergencia() As Int32
		Get
			Return Me._noNaturezaDivergencia			
		End Get
		Set(ByVal value As Int32)
			If Me._noNaturezaDivergencia <> value Then
				Me._noNaturezaDivergencia = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property DsNaturezaDivergencia() As String
		Get
			Return Me._dsNaturezaDivergencia			
		End Get
		Set(ByVal value As String)
			If Me._dsNaturezaDivergencia <> value Then
				_dsNaturezaDivergencia = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  
	''' <summary>
	''' Unlike the data properties, setting the checksum never raises the dirty flag.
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
	''' Chooses the path in _salvar and, when set to Alterar, also turns on the checksum check in
	''' _validar.
	''' </summary>
	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return _noEdicaoObjeto
		End Get
		Set(ByVal value As Enumerador.TipoEdicao)
			_noEdicaoObjeto = value
		End Set
	End Property
	''' <summary>
	''' When True, _validar returns at once without checking any rule.
	''' </summary>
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
	''' Resets the data fields and the checksum through their backing fields, so the dirty flag, the
	''' edit mode and the database handle keep their values.
	''' </summary>
	Public Sub Limpar()
		_cdTipoDivergenciaCaixa = 0
		_dsDivergenciaCaixa = String.Empty
        _icSincronizado = False
		_noNaturezaDivergencia = 0
		_dsNaturezaDivergencia = String.Empty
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
	''' Loads the row for CdTipoDivergenciaCaixa; a code of 0 is rejected before any database
	''' access.
	''' </summary>
	Friend Sub _consultar() 
        If (Me.CdTipoDivergenciaCaixa = 0) Then
            Throw New Exception("Erro na consulta da TipoDivergenciaCaixa, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
		Dim leitor As Data.Common.DbDataReader = Nothing
		Try
			leitor = dal._consultar(Me.BDados, Me.CdTipoDivergenciaCaixa, "", 0)
			' Only the first row is read; if none comes back, every field keeps its current value,
			' yet the dirty flag is still cleared below.
			If leitor.Read() Then
				'obter codigo
				If leitor.Item("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then	
					' Each column goes through its setter with a DBNull fallback: 0 for numbers,
					' String.Empty for text and False for flags.
					Me.CdTipoDivergenciaCaixa = CType(leitor.Item("Cd_TipoDivergenciaCaixa"), Int32)
				Else
					Me.CdTipoDivergenciaCaixa = 0
				End If
				'obter Ds_DivergenciaCaixa
				If leitor.Item("Ds_DivergenciaCaixa") IsNot DBNull.Value Then	
					Me.DsDivergenciaCaixa = CType(leitor.Item("Ds_DivergenciaCaixa"), String)
				Else
					Me.DsDivergenciaCaixa = String.Empty
				End If
				'obter Ic_Sincronizado
				If leitor.Item("Ic_Sincronizado") IsNot DBNull.Value Then	
					Me.IcSincronizado = CType(leitor.Item("Ic_Sincronizado"), Boolean)
				Else
					Me.IcSincronizado = False
				End If
				'obter No_NaturezaDivergencia
				If leitor.Item("No_NaturezaDivergencia") IsNot DBNull.Value Then	
					Me.NoNaturezaDivergencia = CType(leitor.Item("No_NaturezaDivergencia"), Int32)
				Else
					Me.NoNaturezaDivergencia = 0
				End If
				'obter Ds_NaturezaDivergencia
				If leitor.Item("Ds_NaturezaDivergencia") IsNot DBNull.Value Then	
					Me.DsNaturezaDivergencia = CType(leitor.Item("Ds_NaturezaDivergencia"), String)
				Else
					Me.DsNaturezaDivergencia = String.Empty
				End If
				'obter codigo check sum
				If leitor.Item("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CType(leitor.Item("No_CheckSum"), Int32)
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' Clears the flag that the setters above raised while loading, so a freshly read
			' object reports no edits.
			Me._icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' The reader is closed whether the load succeeds or throws; it stays Nothing if the
			' DAL call itself failed.
			If leitor IsNot Nothing Then
				leitor.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar() 
		Try
			' Incluir and Alterar modes decide directly; any other mode asks the DAL whether the
			' code exists. On that existence path the mode is not Alterar, so _validar skips the
			' checksum check.
			If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				Me._alterar()
			Else
				Dim dal = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
				If dal._existe(Me.BDados, Me.CdTipoDivergenciaCaixa) Then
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
			Dim dal = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
            ' Validation runs before insertion, so an object that fails a rule never reaches
            ' dal._incluir.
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
			Dim dal = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
            ' The update is sent only when the stored row differs from the in-memory values.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
            Dim dal = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
            dal._excluir(Me.BDados, Me.CdTipoDivergenciaCaixa)						
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

    ''' <summary>
    ''' Compares with the stored row without disturbing this object: a clone with the same code is
    ''' reloaded by _consultar and then compared. If no row is found, the clone keeps the copied
    ''' values, compares equal and no update is sent.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim boSelecao As TipoDivergenciaCaixaBO = _clonarObjeto()
        boSelecao._consultar()
        Return Not (Me._objetoEIgual(boSelecao))
    End Function

    ''' <summary>
    ''' Copies the code and the three fields that _objetoEIgual compares; DsNaturezaDivergencia and
    ''' NoCheckSum are not copied.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoDivergenciaCaixaBO
        Dim retorno As New TipoDivergenciaCaixaBO(Me.BDados)
        With retorno
            .CdTipoDivergenciaCaixa = Me.CdTipoDivergenciaCaixa
            .DsDivergenciaCaixa = Me.DsDivergenciaCaixa
            .IcSincronizado = Me.IcSincronizado
            .NoNaturezaDivergencia = Me.NoNaturezaDivergencia
        End With
        Return retorno
    End Function

    ''' <summary>
    ''' Returns False at the first differing field among code, description, synchronized flag and
    ''' nature number; DsNaturezaDivergencia takes no part.
    ''' </summary>
    Friend Function _objetoEIgual(TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO) As Boolean
        With TipoDivergenciaCaixaBO
                If .CdTipoDivergenciaCaixa <> Me.CdTipoDivergenciaCaixa Then
                    Return False
                End If
                If .DsDivergenciaCaixa <> Me.DsDivergenciaCaixa Then
                    Return False
                End If
                If .IcSincronizado <> Me.IcSincronizado Then
                    Return False
                End If
                If .NoNaturezaDivergencia <> Me.NoNaturezaDivergencia Then
                    Return False
                End If
        End With
        Return True
    End Function

	Private Function _consultarIdentificadorTipoDivergenciaCaixa(ByRef dal As ITipoDivergenciaCaixaDAL) As Int32
		Dim retorno As Int32
		retorno = dal._consultarIdentificador(Me.BDados)
		Return retorno
	End Function
#End Region
			
#Region "Validacao"

    ''' <summary>
    ''' Collects every failed rule into excecoes and then throws a single ErroValidacaoException, so
    ''' the caller sees all the problems together.
    ''' </summary>
    Private Sub _validar()
        Dim DAL = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL()
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim ehInvalido As Boolean = False
        If Me.IcSincronizando Then
            Return
        Else
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                ' Optimistic concurrency: for example, if this object was loaded with checksum 5
                ' and the stored row now reports 6, the edit is rejected until the record is read
                ' again.
                If DAL._obterNoCheckSum(Me.BDados, Me.CdTipoDivergenciaCaixa) <> Me.NoCheckSum Then
                    excecoes.Add(New ExceptionValidacaoVO("CdTipoDivergenciaCaixa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    ehInvalido = True
                End If
            End If
            ' A zero code is reported as missing, and it joins the checksum error in the same
            ' list.
            If (Me.CdTipoDivergenciaCaixa = 0) Then
                excecoes.Add(New ExceptionValidacaoVO("CdTipoDivergenciaCaixa", "Obrigatório"))
                ehInvalido = True
            End If
        End If


		If ehInvalido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da Tipo Divergencia Caixa {0}", Me.CdTipoDivergenciaCaixa.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region
End Class
