' Holds one title-and-patent record in memory and moves it to and from the database through a DAL
' taken from FabricaDeDados on each call. Setting any of the four data properties to a different
' value raises a shared modified flag, which a load clears again. Saving chooses insert or update
' from NoEdicaoObjeto, or asks the DAL whether the code already exists. Both insert and update run
' _validar first. Updates are written only when a fresh reload shows the stored row differs.
Imports BriviLio.Valor.Comum
Public Class TituloEPatenteBO
#Region "Atributos"
      
  Private _cdTituloEPatente  As Integer
  Private _icSincronizado  As Boolean
  Private _nmAbreviacaoTituloEPatente  As String
  Private _nmTituloEPatente  As String
     
    ''' <summary>
    ''' Checksum as last read by _consultar. In Alterando mode _validar compares it with the stored
    ''' one to detect a concurrent change. Its setter does not raise the modified flag.
    ''' </summary>
    Private _noCheckSum As Integer
    Private _noEdicaoObjeto As Enumerador.TipoEdicao
    Private _icSincronizando As Boolean

    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Modified flag. Nothing converts to False for a Boolean, so a new object starts unmodified.
    ''' Only the four data setters raise it, and _consultar clears it.
    ''' </summary>
    Private _icFoiAtualizado As Boolean = Nothing
    Private _idConexaoCarregada As Integer

#End Region

#Region "Construtores"

    Friend Sub New(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "Propriedades"

    Public Property CdTituloEPatente() As Integer
        Get
            Return _cdTituloEPatente
        End Get
        Set(ByVal value As Integer)
            
            ' Assigning the same value leaves the modified flag untouched, so only real changes
            ' count. The other three data setters follow the same rule.
            If Not _cdTituloEPatente = value Then
                _cdTituloEPatente = value
                _icFoiAtualizado = True
            End If
            
        End Set
    End Property
    Public Property IcSincronizado() As Boolean
        Get
            Return _icSincronizado
        End Get
        Set(ByVal value As Boolean)
            
            If Not _icSincronizado = value Then
                _icSincronizado = value
                _icFoiAtualizado = True
            End If
            
        End Set
    End Property
    Public Property NmAbreviacaoTituloEPatente() As String
        Get
            Return _nmAbreviacaoTituloEPatente
        End Get
        Set(ByVal value As String)
            
            If Not _nmAbreviacaoTituloEPatente = value Then
                _nmAbreviacaoTituloEPatente = value
                _icFoiAtualizado = True
            End If
            
        End Set
    End Property
    Public Property NmTituloEPatente() As String
        Get
            Return _nmTituloEPatente
        End Get
        Set(ByVal value As String)
            
            If Not _nmTituloEPatente = value Then
                _nmTituloEPatente = value
                _icFoiAtualizado = True
            End If
            
        End Set
    End Property
    
    Public Property NoCheckSum() As Integer
        Get
            Return _noCheckSum
        End Get
        Set(ByVal value As Integer)
            _noCheckSum = value
        End Set
    End Property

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
    
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Resets fields directly rather than through the setters, so the modified flag, edit mode,
    ''' syncing flag and database reference keep their values.
    ''' </summary>
    Public Sub Limpar()
        _cdTituloEPatente = 0
        _icSincronizado = False
        _nmAbreviacaoTituloEPatente = String.Empty
        _nmTituloEPatente = String.Empty
        _noCheckSum = 0
    End Sub

    Public Function FoiAtualizado() As Boolean
        Return _icFoiAtualizado
    End Function

    ''' <summary>
    ''' Replaces the database reference used by every later DAL call. Clones made afterwards share
    ''' the new one.
    ''' </summary>
    Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
        _BDados = BDados
    End Sub

#End Region

#Region "DAL"

    Friend Sub _consultar()
        ' A zero code is treated as no key, as in _validar, so the query is refused.
        If Me.CdTituloEPatente = 0 Then
            Throw New Exception("Erro na consulta da TituloEPatente, não foi informado o código para pesquisa")
        End If
    
        Dim tituloEPatenteDAL as ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()
        Dim dr As Common.DbDataReader = Nothing
    
        Try
        
            dr = tituloEPatenteDAL._consultar(_BDados, Me.CdTituloEPatente)
            ' Only the first row is read. If none comes back, the fields keep their current
            ' values. Null columns become 0, False or an empty string.
            If dr.Read Then
              If Not dr("Cd_TituloEPatente") Is DBNull.Value Then Me.CdTituloEPatente = dr("Cd_TituloEPatente") Else Me.CdTituloEPatente = 0
              If Not dr("Ic_Sincronizado") Is DBNull.Value Then Me.IcSincronizado = dr("Ic_Sincronizado") Else Me.IcSincronizado = False
              If Not dr("Nm_AbreviacaoTituloEPatente") Is DBNull.Value Then Me.NmAbreviacaoTituloEPatente = dr("Nm_AbreviacaoTituloEPatente") Else Me.NmAbreviacaoTituloEPatente = String.Empty
              If Not dr("Nm_TituloEPatente") Is DBNull.Value Then Me.NmTituloEPatente = dr("Nm_TituloEPatente") Else Me.NmTituloEPatente = String.Empty
              If Not dr("No_CheckSum") Is DBNull.Value Then Me.NoCheckSum = dr("No_CheckSum") Else Me.NoCheckSum = 0
            End If

            ' Cleared after loading because the setters above raise the flag while the row is
            ' copied in.
            _icFoiAtualizado = False
        
        Catch ex As Exception
            Throw ex
        Finally
        
            ' Closes the reader whether or not the load failed.
            If Not dr Is Nothing Then dr.Close()
        
        End Try
    End Sub

    Friend Sub _salvar()

        Try
            If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluindo Then
                Me._incluir()
            ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
                Me._alterar()
            Else
                ' Any other edit mode lets the DAL lookup by code decide: for example, finding
                ' code 7 means an update. _validar then skips the checksum check, because that
                ' check runs only in Alterando mode.
                Dim tituloEPatenteDAL as ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()
                If tituloEPatenteDAL._existe(Me._BDados, Me.CdTituloEPatente) Then
                    Me._alterar()
                Else
                    Me._incluir()
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _incluir() As Integer
        Try

            Dim tituloEPatenteDAL as ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()
            
            Me._validar()
                                                    
            tituloEPatenteDAL._incluir(Me._BDados, Me)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Function _alterar()
        Try
            Me._validar()
            Dim tituloEPatenteDAL as ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()

            ' Skips the write when the stored row already matches the four data fields, so saving
            ' an unchanged object issues no update.
            If Me._registroFoiAlterado() Then
                tituloEPatenteDAL._alterar(Me._BDados, Me)
            End If
        
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Friend Sub _excluir()
        Try
            Dim tituloEPatenteDAL as ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()
            tituloEPatenteDAL._excluir(Me._BDados, Me.CdTituloEPatente)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Friend Function _registroFoiAlterado() As Boolean
        ' The clone keeps the code, so reloading it fetches the stored row without touching this
        ' object's values or modified flag. If no row is found, the clone keeps the copied values
        ' and compares equal, which gives False.
        Dim tituloEPatenteOriginal As TituloEPatenteBO = Me._clonarObjeto()
        tituloEPatenteOriginal._consultar()
        Return Not Me._objetoEIgual(tituloEPatenteOriginal)
    End Function

    Friend Function _clonarObjeto() As TituloEPatenteBO
        ' Shares this object's database reference. Checksum, edit mode and syncing flag are not
        ' copied.
        Dim clone As New TituloEPatenteBO(_BDados)
        With clone
              .CdTituloEPatente = Me.CdTituloEPatente
              .IcSincronizado = Me.IcSincronizado
              .NmAbreviacaoTituloEPatente = Me.NmAbreviacaoTituloEPatente
              .NmTituloEPatente = Me.NmTituloEPatente
        End With

        Return clone
    End Function

    ''' <summary>
    ''' Checksum is not compared. VB string equality treats Nothing and an empty string as equal, so
    ''' a name loaded from a null column matches one never set.
    ''' </summary>
    Friend Function _objetoEIgual(ByVal TituloEPatenteBO As TituloEPatenteBO) As Boolean
        With TituloEPatenteBO
              If Not .CdTituloEPatente = Me.CdTituloEPatente Then Return False
              If Not .IcSincronizado = Me.IcSincronizado Then Return False
              If Not .NmAbreviacaoTituloEPatente = Me.NmAbreviacaoTituloEPatente Then Return False
              If Not .NmTituloEPatente = Me.NmTituloEPatente Then Return False
        End With

        Return True
    End Function

    ''' <summary>
    ''' Delegates to the DAL, passing this object's database reference.
    ''' </summary>
    Private Function _consultarIdentificadorTituloEPatente(ByRef dal As ITituloEPatenteDAL) As Integer
        Return dal._consultarIdentificador(Me._BDados)
    End Function

    Private Sub _validar()
        Dim dal As ITituloEPatenteDAL = FabricaDeDados.FabricarTituloEPatenteDAL()
        Dim _ex As New List(Of ExceptionValidacaoVO)
        Dim _icErro As Boolean = False
    
        ' While syncing, every check is skipped, including the mandatory code.
        If Me.IcSincronizando Then
            Exit Sub
        End If
    
        If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterando Then
          ' Optimistic concurrency check. For example, if the object loaded NoCheckSum 5 and the
          ' stored value is now 6, another save happened after the load, so the update is
          ' rejected.
          Dim _noCheckSum As Integer = dal._obterNoCheckSum(Me._BDados, Me.CdTituloEPatente)
          If Not _noCheckSum = Me.NoCheckSum Then
            _ex.Add(new ExceptionValidacaoVO("CdTituloEPatente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'" ))
            _icErro = True
          End If
        End If
        
        If Me.CdTituloEPatente = 0 Then
            _ex.Add(new ExceptionValidacaoVO("CdTituloEPatente", "Obrigatório"))
            _icErro = True
        End If
    
        
        ' All failures are collected first and thrown together in one exception that carries the
        ' whole list.
        If _icErro Then 
            Throw New ErroValidacaoException(String.Format("Erro na validação da Titulo E Patente {0}", Me.CdTituloEPatente.ToString()), Nothing, _ex)
        End If

    End Sub 

#End Region

End Class
