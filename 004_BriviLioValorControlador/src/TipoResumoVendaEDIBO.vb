' Holds one TipoResumoVendaEDI row, keyed by the pair DsTipoNaAdministradoraEDI and
' IdAdministradoraCartao, and moves it to and from the database through an ITipoResumoVendaEDIDAL
' that FabricaDeDados builds for each operation. That pair is what _consultar, _existe and
' _excluir send to the DAL. The setters of the three data fields raise a change flag only on a
' real change, and _consultar clears it after loading. _salvar picks insert or update from
' NoEdicaoObjeto or, failing that, from whether the key exists. An update is sent only when
' _registroFoiAlterado reloads a clone and finds that it differs.
Imports System.Data.Common
Imports BriviLio.Valor.Comum

Public Class TipoResumoVendaEDIBO

	Private _conexao As DbConnection
	''' <summary>
	''' First half of the lookup key. It is a text value, and it is passed together with
	''' IdAdministradoraCartao to every keyed DAL call.
	''' </summary>
	Private _dsTipoNaAdministradoraEDI As String
	Private _dsTipoResumoVendaEDI As String
	Private _idAdministradoraCartao As Integer
	Private _noCheckSum As Integer
	Private _noEdicaoObjeto As Enumerador.TipoEdicao
	Private _icSincronizando As Boolean
	Private _BDados As BancoDeDados
    
    ''' <summary>
    ''' The three data setters raise this flag, and _consultar clears it at its end. Checksum, edit
    ''' mode and sync state are not tracked.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = False
	
	''' <summary>
	''' Construtor padrão da TipoResumoVendaEDIBO.
	''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados)
       Me._BDados = BDados
	End Sub
	
	Public Property DsTipoNaAdministradoraEDI() As String
		Get
			Return Me._dsTipoNaAdministradoraEDI
		End Get
		Set(Value As String)
			' VB treats Nothing and "" as equal here, so assigning an empty string to an unset
			' field raises no flag.
			If Not Me._dsTipoNaAdministradoraEDI = Value Then
				Me._dsTipoNaAdministradoraEDI = Value
				Me._icFoiAtualizado = True
			End If
		End Set
	End Property
	
	Public Property DsTipoResumoVendaEDI() As String
		Get
			Return Me._dsTipoResumoVendaEDI
		End Get
		Set(Value As String)
			If Not Me._dsTipoResumoVendaEDI = Value Then
				Me._dsTipoResumoVendaEDI = Value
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
	
	''' <summary>
	''' The checksum is left out of both the change flag and _objetoEIgual, so changing it alone
	''' never causes an update.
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
		' Direct field writes keep _icFoiAtualizado unchanged.
		Me._dsTipoNaAdministradoraEDI = String.Empty
        Me._dsTipoResumoVendaEDI = String.Empty
        Me._idAdministradoraCartao = 0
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
	''' Consulta uma TipoResumoVendaEDI pelo ID.
	''' </summary>	
	Friend Sub _consultar()
		
        ' VB's = also treats Nothing as String.Empty, so an unset text key is refused as well. For
        ' example, DsTipoNaAdministradoraEDI "X" with IdAdministradoraCartao 0 throws before the
        ' DAL is built.
        If (Me.DsTipoNaAdministradoraEDI = String.Empty OrElse Me.IdAdministradoraCartao = 0) Then
            Throw New Exception("Erro na consulta da TipoResumoVendaEDI, não foi informado o código para pesquisa")
        End If
        
        Dim _TipoResumoVendaEDIDAL As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL()
		Dim dr As DbDataReader = Nothing
		
		Try
			dr = _TipoResumoVendaEDIDAL._consultar(Me.BDados, Me.DsTipoNaAdministradoraEDI, Me.IdAdministradoraCartao)
			
			' Only the first row is used. With none, the fields keep their values but the flag is
			' still reset.
			If (dr.Read()) Then
                 ' DBNull becomes String.Empty or 0, and the values are applied through the
                 ' setters.
                 If Not dr("DsTipoNaAdministradoraEDI") Is DBNull.Value Then
					Me.DsTipoNaAdministradoraEDI = dr("DsTipoNaAdministradoraEDI")
				Else 
					Me.DsTipoNaAdministradoraEDI = String.Empty
				End If
                 If Not dr("DsTipoResumoVendaEDI") Is DBNull.Value Then
					Me.DsTipoResumoVendaEDI = dr("DsTipoResumoVendaEDI")
				Else 
					Me.DsTipoResumoVendaEDI = String.Empty
				End If
                 If Not dr("IdAdministradoraCartao") Is DBNull.Value Then
					Me.IdAdministradoraCartao = dr("IdAdministradoraCartao")
				Else 
                    Me.IdAdministradoraCartao = 0
				End If
                 If Not dr("No_CheckSum") Is DBNull.Value Then
					Me.NoCheckSum = dr("No_CheckSum")
				Else 
					Me.NoCheckSum = 0
				End If
                 
            End If
	        
            ' After a load the object counts as unchanged, so FoiAtualizado reflects only later
            ' edits.
            Me._icFoiAtualizado = False
	        
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the reader on both the success and the failure path. dr stays Nothing if the
            ' DAL query itself threw.
            If (Not dr Is Nothing) Then
                dr.Close()
            End If
        End Try
    End Sub
	
	Friend Sub _salvar()
		Try 
            ' When the mode is neither Inclusao nor Alteracao, the code falls back to _existe on
            ' the text-and-id key.
            If (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Inclusao) Then
				Me._incluir()
			ElseIf (Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alteracao) Then
				Me._alterar()
            Else
                Dim _TipoResumoVendaEDIDAL As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL()
                If _TipoResumoVendaEDIDAL._existe(Me.BDados, Me.DsTipoNaAdministradoraEDI, Me.IdAdministradoraCartao) Then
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
	''' Persiste um TipoResumoVendaEDIBO no banco de dados.
	''' </summary>
	Friend Function _incluir() As Integer
		Try 
			Dim _TipoResumoVendaEDIDAL As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL()
                  
            Me._validar()
            
            _TipoResumoVendaEDIDAL._incluir(Me.BDados, Me)
		Catch ex As Exception
            Throw ex
		End Try
		
	End Function
	
	''' <summary>
	''' Altera um objeto TipoResumoVendaEDIBO.
	''' </summary>
	Friend Function _alterar()
		Try 
            Me._validar()
			Dim _TipoResumoVendaEDIDAL As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL()
			
            ' The update is skipped when the stored row already matches, at the price of one extra
            ' read.
            If (Me._registroFoiAlterado()) Then
			    _TipoResumoVendaEDIDAL._alterar(Me.BDados, Me)
			End If
			
		Catch ex As Exception
			Throw ex
		End Try
	End Function
	
    Friend Sub _excluir()
    
        Try
            
            Dim _TipoResumoVendaEDIDAL As ITipoResumoVendaEDIDAL = FabricaDeDados.FabricarTipoResumoVendaEDIDAL()
            
             ' Deletion uses the same two-part key as the query, so both values must be set before
             ' this runs.
             _TipoResumoVendaEDIDAL._excluir(Me.BDados, Me.DsTipoNaAdministradoraEDI, Me.IdAdministradoraCartao)
            
        Catch ex As Exception
            Throw ex
        End Try
        
    End Sub
    
    Friend Function _registroFoiAlterado() As Boolean
        
        ' The clone copies the key and DsTipoResumoVendaEDI, and _consultar overwrites them from
        ' the database, so only in-memory edits produce a difference. With no stored row, the
        ' clone keeps the copies and no update is sent. If the key is empty or 0, _consultar
        ' throws here.
        Dim comparar As TipoResumoVendaEDIBO = Me._clonarObjeto()
        comparar._consultar()
        
        Return Not Me._objetoEIgual(comparar)
        
    End Function
    
    
    Friend Function _clonarObjeto() As TipoResumoVendaEDIBO
        
        ' The clone is built on the same BancoDeDados as this object, so the reload reads the same
        ' database.
        Dim clone As New TipoResumoVendaEDIBO(Me.BDados)
        
        With clone
		    .DsTipoNaAdministradoraEDI  = 	Me.DsTipoNaAdministradoraEDI
		    .DsTipoResumoVendaEDI  = 	Me.DsTipoResumoVendaEDI
		    .IdAdministradoraCartao  = 	Me.IdAdministradoraCartao
	    End With
	    
	    Return clone
	    
    End Function
    
    Friend Function _objetoEIgual(TipoResumoVendaEDIBO As TipoResumoVendaEDIBO) As Boolean
        
        With TipoResumoVendaEDIBO
            ' Compares the two descriptions and the administrator id only; NoCheckSum and the edit
            ' mode take no part.
            If Not (.DsTipoNaAdministradoraEDI = Me.DsTipoNaAdministradoraEDI) Then Return False
	        If Not (.DsTipoResumoVendaEDI = Me.DsTipoResumoVendaEDI) Then Return False
	        If Not (.IdAdministradoraCartao = Me.IdAdministradoraCartao) Then Return False
	        Return True
	    End With
        
    End Function
	
	Private Function _consultarIdentificadorTipoResumoVendaEDI(ByRef dal As ITipoResumoVendaEDIDAL) As Integer
		Return dal._consultarIdentificador(Me.BDados)
	End Function
	
	
	''' <summary>
	''' Valida as informações do objeto de negócio antes das operações de manuntenção.
	''' </summary>
	Private Sub _validar()
		Dim erros As List(Of ExceptionValidacaoVO) = New List(Of ExceptionValidacaoVO)   
		
		Dim icErro As Boolean = False
		
		If (icErro) Then
			Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", Me.IdAdministradoraCartao.ToString()), Nothing, erros)
		End If		
	End Sub
	
	#Region "Métodos não gerados pelo framework"
    
	#End Region
	
End Class
