' Holds one TipoAjusteEDI row, keyed by IdAdministradoraCartao and IdTipoAjusteEDI, and moves it
' to and from the database through an ITipoAjusteEDIDAL that FabricaDeDados builds for each
' operation. The property setters raise a change flag only when a value really differs, and
' _consultar loads the row and then clears that flag. _salvar chooses insert or update from
' NoEdicaoObjeto, or asks the DAL whether the key exists when neither mode is set. An update is
' sent only after _registroFoiAlterado has cloned the object, reloaded the clone from the database
' and found a difference. Every DAL call receives the BancoDeDados given to the constructor or to
' DefinirBDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TipoAjusteEDIBO

	Private _conexao As DbConnection
	Private _dsTipoAjusteEDI As String
	Private _idAdministradoraCartao As Integer
	Private _idTipoAjusteEDI As Integer
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
    
    ''' <summary>
    ''' The description and id setters set this to True on a real change, and _consultar resets it
    ''' to False at its end. NoCheckSum, NoEdicaoObjeto and IcSincronizando never touch it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
	
	''' <summary>
	''' Construtor padrão da TipoAjusteEDIBO.
	''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
       Me._BDados = BDados
	End Sub
	
	Public Property DsTipoAjusteEDI() As String
		Get
			Return Me._dsTipoAjusteEDI
		End Get
		Set(Value As String)
			' VB string = treats Nothing as equal to an empty string, so setting "" on a
			' description that was never assigned does not raise the change flag.
			If Not Me._dsTipoAjusteEDI = Value Then
				Me._dsTipoAjusteEDI = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property IdAdministradoraCartao() As Integer
		Get
			Return Me._idAdministradoraCartao
		End Get
		Set(Value As Integer)
			If Not Me._idAdministradoraCartao = Value Then
				Me._idAdministradoraCartao = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property IdTipoAjusteEDI() As Integer
		Get
			Return Me._idTipoAjusteEDI
		End Get
		Set(Value As Integer)
			If Not Me._idTipoAjusteEDI = Value Then
				Me._idTipoAjusteEDI = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' The checksum is left out of the change flag and out of _objetoEIgual, so a checksum
	''' difference alone never marks the object as changed or triggers an update.
	''' </summary>
	Public Property NoCheckSum() As Integer
		Get
			Return Me._noCheckSum
		End Get
		Set(Value As Integer)
			Me._noCheckSum = Value
		End Set
	End Property
	
	Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
		Get
			Return Me._noEdicaoObjeto
		End Get
		Set(Value As Enumerador.TipoEdicao)
			Me._noEdicaoObjeto = Value
		End Set
	End Property
	
	Public Property IcSincronizando() As Boolean
		Get
			Return Me._icSincronizando
		End Get
		Set(Value As Boolean)
			Me._icSincronizando = Value
		End Set
	End Property
	
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property
	
	''' <summary>
	''' Esse método foi criado para popular o objeto com default values caso seja essa a necessidade.
	''' </summary>
	Public Sub Limpar()
		' Writes the fields directly instead of going through the properties, so clearing does not
		' change _icFoiAtualizado.
		Me._dsTipoAjusteEDI = String.Empty
        Me._idAdministradoraCartao = 0
        Me._idTipoAjusteEDI = 0
		Me._noCheckSum = 0
		
	End Sub
	
	''' <summary>
	''' Utilizado para informar que algum valor foi atualizado.
	''' </summary>
	Public Function FoiAtualizado() As Boolean
        Return Me._icFoiAtualizado
	End Function
	
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        Me._BDados = BDados
    End Sub
	
	''' <summary>
	''' Consulta uma TipoAjusteEDI pelo ID.
	''' </summary>	
	Friend Sub _consultar()
		
        ' Both parts of the key are required. If either is 0, the query is refused before any DAL
        ' is built; for example, IdAdministradoraCartao 5 with IdTipoAjusteEDI 0 throws.
        If (Me.IdAdministradoraCartao = 0 OrElse Me.IdTipoAjusteEDI = 0) Then
            Throw New Exception("Erro na consulta da TipoAjusteEDI, não foi informado o código para pesquisa")
        End If
        
        Dim _TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
		Dim dr As DbDataReader = Nothing
		
		Try
			dr = _TipoAjusteEDIDAL._consultar(Me.BDados, Me.IdAdministradoraCartao, Me.IdTipoAjusteEDI)
			
			' Only the first row is read. If none comes back, every field keeps its current value,
			' yet the change flag is still cleared below.
			If (dr.Read()) Then
                 ' Null columns become String.Empty or 0. The values go through the property
                 ' setters, which may raise the flag before it is reset.
                 If Not dr("DsTipoAjusteEDI") Is DBNull.Value Then
					Me.DsTipoAjusteEDI = dr("DsTipoAjusteEDI")
				Else 
					Me.DsTipoAjusteEDI = String.Empty
				End If
                 If Not dr("IdAdministradoraCartao") Is DBNull.Value Then
					Me.IdAdministradoraCartao = dr("IdAdministradoraCartao")
				Else 
                    Me.IdAdministradoraCartao = 0
				End If
                 If Not dr("IdTipoAjusteEDI") Is DBNull.Value Then
					Me.IdTipoAjusteEDI = dr("IdTipoAjusteEDI")
				Else 
                    Me.IdTipoAjusteEDI = 0
				End If
                 If Not dr("No_CheckSum") Is DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else 
					Me.NoCheckSum = 0
				End If
                 
            End If
	        
            ' Marks the object as matching the database after a load, so FoiAtualizado reports
            ' only edits made afterwards.
            Me._icFoiAtualizado = False
	        
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and failure. dr stays Nothing if the DAL call
            ' itself threw.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
    End Sub
	
	Friend Sub _salvar()
		Try 
            ' An explicit Inclusao or Alteracao wins. Any other NoEdicaoObjeto value falls back to
            ' an existence check on the composite key.
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
				Me._incluir()
			ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
				Me._alterar()
            Else
                Dim _TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
                If _TipoAjusteEDIDAL._existe(Me.BDados, Me.IdAdministradoraCartao, Me.IdTipoAjusteEDI) Then
				    Me._alterar()
			    Else
				    Me._incluir()
			    End If
			End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
	
	''' <summary>
	''' Persiste um TipoAjusteEDIBO no banco de dados.
	''' </summary>
	Friend Function _incluir() As Integer
		Try 
			Dim _TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
                  
            Me._validar()
            
            _TipoAjusteEDIDAL._incluir(Me.BDados, Me)
            ' Returns whatever IdTipoAjusteEDI holds once the DAL insert has run.
            Return Me.IdTipoAjusteEDI
		Catch ex As Exception
            Throw ex
		End Try
		
	End Function
	
	''' <summary>
	''' Altera um objeto TipoAjusteEDIBO.
	''' </summary>
	Friend Function _alterar()
		Try 
            Me._validar()
			Dim _TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
			
            ' The DAL update is skipped when the stored row already matches, at the cost of one
            ' extra query per update.
            If (Me._registroFoiAlterado()) Then
			    _TipoAjusteEDIDAL._alterar(Me.BDados, Me)
			End If
			
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
    Friend Sub _excluir()
    
        Try
            
            Dim _TipoAjusteEDIDAL As ITipoAjusteEDIDAL = FabricaDeDados.FabricarTipoAjusteEDIDAL()
            
             _TipoAjusteEDIDAL._excluir(Me.BDados, Me.IdAdministradoraCartao, Me.IdTipoAjusteEDI)
            
        Catch ex As Exception
            Throw ex
        End Try
        
    End Sub
    
    Friend Function _registroFoiAlterado() As Boolean
        
        ' The clone carries the current key and description, and _consultar then overwrites them
        ' with the stored row, so any difference comes from edits in memory. If no row exists, the
        ' clone keeps the copied values and no update is sent.
        Dim comparar As TipoAjusteEDIBO = Me._clonarObjeto()
        comparar._consultar()
        
        Return Not Me._objetoEIgual(comparar)
        
    End Function
    
    
    Friend Function _clonarObjeto() As TipoAjusteEDIBO
        
        ' The clone shares this object's BancoDeDados, so the reload runs against the same
        ' database as the caller.
        Dim clone As New TipoAjusteEDIBO(Me.BDados)
        
        With clone
		    .DsTipoAjusteEDI  = 	Me.DsTipoAjusteEDI
		    .IdAdministradoraCartao  = 	Me.IdAdministradoraCartao
		    .IdTipoAjusteEDI  = 	Me.IdTipoAjusteEDI
	    End With
	    
	    Return clone
	    
    End Function
    
    Friend Function _objetoEIgual(TipoAjusteEDIBO As TipoAjusteEDIBO) As Boolean
        
        With TipoAjusteEDIBO
            ' Only the description and the two ids are compared; NoCheckSum and the edit mode are
            ' ignored.
            If Not (.DsTipoAjusteEDI = Me.DsTipoAjusteEDI) Then Return False
	        If Not (.IdAdministradoraCartao = Me.IdAdministradoraCartao) Then Return False
	        If Not (.IdTipoAjusteEDI = Me.IdTipoAjusteEDI) Then Return False
	        Return True
	    End With
        
    End Function
	
	Private Function _consultarIdentificadorTipoAjusteEDI(ByRef dal As ITipoAjusteEDIDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function
	
	
	''' <summary>
	''' Valida as informações do objeto de negócio antes das operações de manuntenção.
	''' </summary>
	Private Sub _validar()
		Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)   
		
		Dim icErro As Boolean = False
		
		If (icErro) Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTipoAjusteEDI.ToString()), Nothing, erros)
		End If		
	End Sub
	
	#Region "Métodos não gerados pelo framework"
    
	#End Region
	
End Class
