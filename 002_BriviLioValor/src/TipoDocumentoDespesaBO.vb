' Holds one expense-document type record in memory and reads, inserts, updates or deletes it
' through a DAL from FabricaDeDados. Each call uses the BancoDeDados handle held in _BDados. The
' data setters mark the object as changed only on a real change, and _consultar clears that mark
' after loading. _salvar picks insert or update from NoEdicaoObjeto or from the DAL's existence
' check, and both paths validate first. An update goes out only when a reloaded clone differs, and
' in Alterar mode a mismatch between the stored checksum and NoCheckSum blocks it.
Imports BriviLio.Valor.Comum

Public Class TipoDocumentoDespesaBO
	Private _conexao As Data.Common.DbConnection
	Private _cdTipoDocumentoDespesa As Int32
	Private _icUtilizadoEmFolha As Boolean								
	Private _nmTipoDocumentoDespesa As String								
	 Private _noCheckSum As Int32
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
	 ''' <summary>
	 ''' Dirty flag: raised by the data setters and reset only by _consultar; Limpar leaves it
	 ''' unchanged.
	 ''' </summary>
	 Private _icFoiAtualizado As Boolean = False
	''' <summary>
	''' Friend constructor; the handle stored here is passed to every DAL call until DefinirBDados
	''' replaces it.
	''' </summary>
	Friend Sub New(ByRef BDados As BancoDeDados) 
		Me._BDados = BDados
	End Sub

	Public Property CdTipoDocumentoDespesa() As Int32
		Get
			Return Me._cdTipoDocumentoDespesa			
		End Get
		Set(ByVal value As Int32)
			' Only a differing value raises the dirty flag; assigning the same value leaves it
			' alone.
			If Me._cdTipoDocumentoDespesa <> value Then
				Me._cdTipoDocumentoDespesa = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property IcUtilizadoEmFolha() As Boolean
		Get
			Return Me._icUtilizadoEmFolha			
		End Get
		Set(ByVal value As Boolean)
			If Me._icUtilizadoEmFolha <> value Then
				Me._icUtilizadoEmFolha = value
                Me._icFoiAtualizado = True
			End If
		End Set
	End Property		
  	Public Property NmTipoDocumentoDespesa() As String
		Get
			Return Me._nmTipoDocumentoDespesa			
		End Get
		Set(ByVal value As String)
			' Nothing and String.Empty compare equal under VB string rules, so swapping one for
			' the other does not mark a change.
			If Me._nmTipoDocumentoDespesa <> value Then
				_nmTipoDocumentoDespesa = value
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
	''' Drives the choice in _salvar; Alterar also enables the checksum check in _validar.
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
	''' Assigns the backing fields directly, so the dirty flag, edit mode and handle keep their
	''' values.
	''' </summary>
	Public Sub Limpar()
		_cdTipoDocumentoDespesa = 0
        _icUtilizadoEmFolha = False
		_nmTipoDocumentoDespesa = String.Empty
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
	''' Loads the row for CdTipoDocumentoDespesa; a code of 0 throws before the DAL is reached.
	''' </summary>
	Friend Sub _consultar() 
        If (Me.CdTipoDocumentoDespesa = 0) Then
            Throw New Exception("Erro na consulta da TipoDocumentoDespesa, não foi informado o código para pesquisa")
        End If

        Dim dal = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
		Dim leitor As Data.Common.DbDataReader = Nothing
		Try
			leitor = dal._consultar(Me.BDados, Me.CdTipoDocumentoDespesa, -1)
			' Only the first row is used; with no row the fields stay as they were, but the dirty
			' flag is still cleared.
			If leitor.Read() Then
				'obter codigo
				If leitor.Item("Cd_TipoDocumentoDespesa") IsNot DBNull.Value Then	
					' Each column goes through its setter, with 0, False or String.Empty used when
					' it is DBNull.
					Me.CdTipoDocumentoDespesa = CType(leitor.Item("Cd_TipoDocumentoDespesa"), Int32)
				Else
					Me.CdTipoDocumentoDespesa = 0
				End If
				'obter Ic_UtilizadoEmFolha
				If leitor.Item("Ic_UtilizadoEmFolha") IsNot DBNull.Value Then	
					Me.IcUtilizadoEmFolha = CType(leitor.Item("Ic_UtilizadoEmFolha"), Boolean)
				Else
					Me.IcUtilizadoEmFolha = False
				End If
				'obter Nm_TipoDocumentoDespesa
				If leitor.Item("Nm_TipoDocumentoDespesa") IsNot DBNull.Value Then	
					Me.NmTipoDocumentoDespesa = CType(leitor.Item("Nm_TipoDocumentoDespesa"), String)
				Else
					Me.NmTipoDocumentoDespesa = String.Empty
				End If
				'obter codigo check sum
				If leitor.Item("No_CheckSum") IsNot DBNull.Value Then
					Me.NoCheckSum = CType(leitor.Item("No_CheckSum"), Int32)
				Else
					Me.NoCheckSum = 0
				End If
			End If
			' Undoes the dirty marks that the setters raised during loading.
			Me._icFoiAtualizado = False
		Catch ex As Exception
			Throw ex
		Finally
			' Closes the reader on success and on failure; it is Nothing only if the DAL call
			' threw.
			If leitor IsNot Nothing Then
				leitor.Close()
			End If
		End Try
	End Sub

	Friend Sub _salvar() 
		Try
			' Any mode other than Incluir or Alterar falls back to the DAL's existence check, and
			' on that path _validar skips the checksum check.
			If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
				Me._incluir()
			ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
				Me._alterar()
			Else
				Dim dal = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
				If dal._existe(Me.BDados, Me.CdTipoDocumentoDespesa) Then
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
			Dim dal = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
            ' Validation precedes insertion, so a failing object is never inserted.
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
			Dim dal = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
            ' Skips the database write when the stored row already matches.
            If Me._registroFoiAlterado() Then
                dal._alterar(Me.BDados, Me)
            End If
		Catch ex As Exception
			Throw ex
		End Try
	End Function

	Friend Sub _excluir()
		Try
            Dim dal = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
            dal._excluir(Me.BDados, Me.CdTipoDocumentoDespesa)						
		Catch ex As Exception
			Throw ex
		End Try
	End Sub

    ''' <summary>
    ''' Reloads a clone instead of this object, so the in-memory edits survive the comparison; if
    ''' the row is gone, the clone keeps the copied values and compares equal.
    ''' </summary>
    Friend Function _registroFoiAlterado() As Boolean
        Dim boSelecao As TipoDocumentoDespesaBO = _clonarObjeto()
        boSelecao._consultar()
        Return Not (Me._objetoEIgual(boSelecao))
    End Function

    ''' <summary>
    ''' Copies code, flag and name, the same fields _objetoEIgual compares, so any difference comes
    ''' only from the reload.
    ''' </summary>
    Friend Function _clonarObjeto() As TipoDocumentoDespesaBO
        Dim retorno As New TipoDocumentoDespesaBO(Me.BDados)
        With retorno
            .CdTipoDocumentoDespesa = Me.CdTipoDocumentoDespesa
            .IcUtilizadoEmFolha = Me.IcUtilizadoEmFolha
            .NmTipoDocumentoDespesa = Me.NmTipoDocumentoDespesa
        End With
        Return retorno
    End Function

    ''' <summary>
    ''' Returns False at the first differing field among code, payroll flag and name.
    ''' </summary>
    Friend Function _objetoEIgual(TipoDocumentoDespesaBO As TipoDocumentoDespesaBO) As Boolean
        With TipoDocumentoDespesaBO
                If .CdTipoDocumentoDespesa <> Me.CdTipoDocumentoDespesa Then
                    Return False
                End If
                If .IcUtilizadoEmFolha <> Me.IcUtilizadoEmFolha Then
                    Return False
                End If
                If .NmTipoDocumentoDespesa <> Me.NmTipoDocumentoDespesa Then
                    Return False
                End If
        End With
        Return True
    End Function

	Private Function _consultarIdentificadorTipoDocumentoDespesa(ByRef dal As ITipoDocumentoDespesaDAL) As Int32
		Dim retorno As Int32
		retorno = dal._consultarIdentificador(Me.BDados)
		Return retorno
	End Function
#End Region
			
#Region "Validacao"

    ''' <summary>
    ''' Gathers failures into one list and throws once; a zero code is not rejected here, and
    ''' IcSincronizando skips every check.
    ''' </summary>
    Private Sub _validar()
        Dim DAL = FabricaDeDados.FabricarTipoDocumentoDespesaDAL()
        Dim excecoes As New List(Of ExceptionValidacaoVO)
        Dim ehInvalido As Boolean = False
        If Me.IcSincronizando Then
            Return
        Else
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
                ' Example: loaded with checksum 5 while the stored row now reports 6, so the edit
                ' is refused until the record is read again.
                If DAL._obterNoCheckSum(Me.BDados, Me.CdTipoDocumentoDespesa) <> Me.NoCheckSum Then
                    excecoes.Add(New ExceptionValidacaoVO("CdTipoDocumentoDespesa", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
                    ehInvalido = True
                End If
            End If
        End If


		If ehInvalido Then
            Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.CdTipoDocumentoDespesa.ToString()), Nothing, excecoes)
        End If
    End Sub

#End Region
End Class
