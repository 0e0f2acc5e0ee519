' Holds one TipoCapturaEDI row and moves it to and from the database through an ITipoCapturaEDIDAL
' that FabricaDeDados builds for each operation. The DsTipoCaptura and IdTipoCaptura setters raise
' a change flag only on a real change, and _consultar loads a row and then clears the flag.
' _salvar chooses insert or update from NoEdicaoObjeto, falling back to the DAL's _existe when
' neither mode is set. An update is sent only when _registroFoiAlterado, which reloads a clone and
' compares it, finds a difference. Every DAL call receives the BancoDeDados set in the constructor
' or by DefinirBDados.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TipoCapturaEDIBO

	Private _conexao As DbConnection
	Private _dsTipoCaptura As String
	Private _idTipoCaptura As Integer
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
    
    ''' <summary>
    ''' Becomes True after a setter changes DsTipoCaptura or IdTipoCaptura, and False again once
    ''' _consultar finishes.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
	
	''' <summary>
	''' Construtor padrão da TipoCapturaEDIBO.
	''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
       Me._BDados = BDados
	End Sub
	
	Public Property DsTipoCaptura() As String
		Get
			Return Me._dsTipoCaptura
		End Get
		Set(Value As String)
			' Under VB string comparison Nothing equals "", so assigning an empty string to an
			' unset description leaves the flag False.
			If Not Me._dsTipoCaptura = Value Then
				Me._dsTipoCaptura = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property IdTipoCaptura() As Integer
		Get
			Return Me._idTipoCaptura
		End Get
		Set(Value As Integer)
			If Not Me._idTipoCaptura = Value Then
				Me._idTipoCaptura = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	''' <summary>
	''' The checksum is not tracked by the flag nor compared in _objetoEIgual, so a checksum change
	''' alone never triggers an update.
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
		' Bypasses the setters, so resetting the fields leaves _icFoiAtualizado as it was.
		Me._dsTipoCaptura = String.Empty
        Me._idTipoCaptura = 0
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
	''' Consulta uma TipoCapturaEDI pelo ID.
	''' </summary>	
	Friend Sub _consultar()
		
        Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL()
		Dim dr As DbDataReader = Nothing
		
		Try
			dr = _TipoCapturaEDIDAL._consultar(Me.BDados, "", 0)
			
			' Reads only the first row. With no row, the fields stay as they were and the flag is
			' still cleared.
			If (dr.Read()) Then
                 ' DBNull columns map to String.Empty or 0, and the values pass through the
                 ' setters before the flag is reset below.
                 If Not dr("DsTipoCaptura") Is DBNull.Value Then
					Me.DsTipoCaptura = dr("DsTipoCaptura")
				Else 
					Me.DsTipoCaptura = String.Empty
				End If
                 If Not dr("IdTipoCaptura") Is DBNull.Value Then
					Me.IdTipoCaptura = dr("IdTipoCaptura")
				Else 
                    Me.IdTipoCaptura = 0
				End If
                 If Not dr("No_CheckSum") Is DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else 
					Me.NoCheckSum = 0
				End If
                 
            End If
	        
            Me._icFoiAtualizado = False
	        
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether or not the read failed, releasing the reader before any exception
            ' propagates.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
    End Sub
	
	Friend Sub _salvar()
		Try 
            ' Any NoEdicaoObjeto other than Inclusao or Alteracao asks the DAL whether a record
            ' exists, then updates or inserts accordingly.
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
				Me._incluir()
			ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
				Me._alterar()
            Else
                Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL()
                If _TipoCapturaEDIDAL._existe(Me.BDados) Then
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
	''' Persiste um TipoCapturaEDIBO no banco de dados.
	''' </summary>
	Friend Function _incluir() As Integer
		Try 
			Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL()
                  
            Me._validar()
            
            _TipoCapturaEDIDAL._incluir(Me.BDados, Me)
            ' Returns the IdTipoCaptura held after the DAL insert has run.
            Return Me.IdTipoCaptura
		Catch ex As Exception
            Throw ex
		End Try
		
	End Function
	
	''' <summary>
	''' Altera um objeto TipoCapturaEDIBO.
	''' </summary>
	Friend Function _alterar()
		Try 
            Me._validar()
			Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL()
			
            ' Skips the DAL update when the stored row already matches the object, at the cost of
            ' one extra read.
            If (Me._registroFoiAlterado()) Then
			    _TipoCapturaEDIDAL._alterar(Me.BDados, Me)
			End If
			
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
    Friend Sub _excluir()
    
        Try
            
            Dim _TipoCapturaEDIDAL As ITipoCapturaEDIDAL = FabricaDeDados.FabricarTipoCapturaEDIDAL()
            
             _TipoCapturaEDIDAL._excluir(Me.BDados, Me.IdTipoCaptura)
            
        Catch ex As Exception
            Throw ex
        End Try
        
    End Sub
    
    Friend Function _registroFoiAlterado() As Boolean
        
        ' The clone starts with the current values, and _consultar replaces them with the stored
        ' row. If no row is read, they stay equal and nothing is updated.
        Dim comparar As TipoCapturaEDIBO = Me._clonarObjeto()
        comparar._consultar()
        
        Return Not Me._objetoEIgual(comparar)
        
    End Function
    
    
    Friend Function _clonarObjeto() As TipoCapturaEDIBO
        
        ' The clone uses the same BancoDeDados, so the comparison reads from the database this
        ' object writes to.
        Dim clone As New TipoCapturaEDIBO(Me.BDados)
        
        With clone
		    .DsTipoCaptura  = 	Me.DsTipoCaptura
		    .IdTipoCaptura  = 	Me.IdTipoCaptura
	    End With
	    
	    Return clone
	    
    End Function
    
    Friend Function _objetoEIgual(TipoCapturaEDIBO As TipoCapturaEDIBO) As Boolean
        
        With TipoCapturaEDIBO
            ' Only the description and the id are compared; NoCheckSum is ignored.
            If Not (.DsTipoCaptura = Me.DsTipoCaptura) Then Return False
	        If Not (.IdTipoCaptura = Me.IdTipoCaptura) Then Return False
	        Return True
	    End With
        
    End Function
	
	Private Function _consultarIdentificadorTipoCapturaEDI(ByRef dal As ITipoCapturaEDIDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function
	
	
	''' <summary>
	''' Valida as informações do objeto de negócio antes das operações de manuntenção.
	''' </summary>
	Private Sub _validar()
		Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)   
		
		Dim icErro As Boolean = False
		
		If (icErro) Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdTipoCaptura.ToString()), Nothing, erros)
		End If		
	End Sub
	
	#Region "Métodos não gerados pelo framework"
    
	#End Region
	
End Class
