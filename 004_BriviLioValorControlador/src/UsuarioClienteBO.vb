Imports BriviLio.Valor.Comum
Imports System.Data.Common

''' <summary>
''' Same load, validate and save pattern as UsuarioBO, keyed by IdUsuarioCliente.
''' </summary>
Public Class UsuarioClienteBO 
   
#Region " Propriedades "

Private _conexao As DbConnection

Private _dsEmail As String   
Public Property DsEmail() As String
   Get
      Return _dsEmail
   End Get
   Set(ByVal value As String)
      ' The change flag is set only on a real difference. Nothing and an empty string compare
      ' as equal here, so that switch marks nothing.
      If _dsEmail <> value Then
         _dsEmail = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _dsTelefone As String   
Public Property DsTelefone() As String
   Get
      Return _dsTelefone
   End Get
   Set(ByVal value As String)
      If _dsTelefone <> value Then
         _dsTelefone = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _idCliente As Integer   
Public Property IdCliente() As Integer
   Get
      Return _idCliente
   End Get
   Set(ByVal value As Integer)
      ' Nothing stored here becomes 0, which validation treats as missing.
      If _idCliente <> value Then
         _idCliente = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _idUsuarioCliente As Integer   
Public Property IdUsuarioCliente() As Integer
   Get
      Return _idUsuarioCliente
   End Get
   Set(ByVal value As Integer)
      If _idUsuarioCliente <> value Then
         _idUsuarioCliente = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _nmUsuarioCliente As String   
Public Property NmUsuarioCliente() As String
   Get
      Return _nmUsuarioCliente
   End Get
   Set(ByVal value As String)
      If _nmUsuarioCliente <> value Then
         _nmUsuarioCliente = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _nmCliente As String   
Public Property NmCliente() As String
   Get
      Return _nmCliente
   End Get
   Set(ByVal value As String)
      If _nmCliente <> value Then
         _nmCliente = value
         _icFoiAtualizado = True
      End If
   End Set
End Property
   
Private _noCheckSum As Integer
''' <summary>
''' Utilizado para controlar os objetos sincronizados na alteração, de forma que não permita alterações em objetos antigos.
''' </summary>
Public Property NoCheckSum() As Integer
   Get
      ' Setting the checksum leaves the change flag alone. It must match the stored value for
      ' an Alterar to pass validation.
      Return _noCheckSum
   End Get
   Set(ByVal value As Integer)
      _noCheckSum = value
   End Set
End Property

Private _noEdicaoObjeto As Enumerador.TipoEdicao
''' <summary>
''' Esse controle é ultilizado para controlar a forma de gravação dos objetos no banco.
''' </summary>
Public Property NoEdicaoObjeto() As Enumerador.TipoEdicao
   Get
      Return _noEdicaoObjeto
   End Get
   Set(ByVal value As Enumerador.TipoEdicao)
      _noEdicaoObjeto = value
   End Set
End Property

Private _icSincronizando As Boolean
Public Property IcSincronizando() As Boolean
   Get
      Return _icSincronizando
   End Get
   Set(ByVal value As Boolean)
      _icSincronizando = value
   End Set
End Property

Private _BDados As BancoDeDados
Public Property BDados() As BancoDeDados
   Get
      Return _BDados
   End Get
   Set(ByVal value As BancoDeDados)
      _BDados = value
   End Set
End Property

#End Region

Friend Sub New(ByRef BDados As BancoDeDados)
   ' Friend constructor, so instances come only from inside this assembly. Only the database
   ' reference is kept.
   _BDados = BDados
End Sub

''' <summary>
''' Limpa o Objeto, setando todos os campos como Nothing
''' </summary>
Public Sub Limpar()
' Bypasses the setters, so FoiAtualizado is not reset or raised by clearing.
_dsEmail = String.Empty
_dsTelefone = String.Empty
_idCliente = Nothing
_idUsuarioCliente = Nothing
_nmUsuarioCliente = String.Empty
_nmCliente = String.Empty
_noCheckSum = Nothing
End Sub

Private _icFoiAtualizado As Boolean = False
''' <summary>
''' Verifica se objeto sofreu alguma alteração em seu estado
''' </summary> 
Public Function FoiAtualizado() As Boolean
   Return _icFoiAtualizado
End Function


''' <summary>
''' Define o banco de dados utilizado pelo objeto
''' </summary> 
Public Sub DefinirBDados(ByRef BDados As BancoDeDados)
   _BDados = BDados
End Sub

#Region " Funções de CRUD "

Friend Sub _consultar()
   ' A nonzero IdUsuarioCliente is required before querying. If no row is returned the fields
   ' are left unchanged and the flag is still cleared.
   If Me.IdUsuarioCliente = Nothing Then
      Throw New Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
   End If
   Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
   Dim drUsuarioCliente As DbDataReader = Nothing
   Try 
      drUsuarioCliente = dal._consultar(Me.BDados, Me.IdUsuarioCliente)
      If drUsuarioCliente.Read Then
         If drUsuarioCliente("DsEmail") IsNot DBNull.Value Then
            Me.DsEmail = drUsuarioCliente("DsEmail")
         Else
            Me.DsEmail = String.Empty
         End If            
         If drUsuarioCliente("DsTelefone") IsNot DBNull.Value Then
            Me.DsTelefone = drUsuarioCliente("DsTelefone")
         Else
            Me.DsTelefone = String.Empty
         End If            
         If drUsuarioCliente("IdCliente") IsNot DBNull.Value Then
            Me.IdCliente = drUsuarioCliente("IdCliente")
         Else
            Me.IdCliente = Nothing
         End If            
         If drUsuarioCliente("IdUsuarioCliente") IsNot DBNull.Value Then
            Me.IdUsuarioCliente = drUsuarioCliente("IdUsuarioCliente")
         Else
            Me.IdUsuarioCliente = Nothing
         End If            
         If drUsuarioCliente("NmUsuarioCliente") IsNot DBNull.Value Then
            Me.NmUsuarioCliente = drUsuarioCliente("NmUsuarioCliente")
         Else
            Me.NmUsuarioCliente = String.Empty
         End If            
         If drUsuarioCliente("NmCliente") IsNot DBNull.Value Then
            Me.NmCliente = drUsuarioCliente("NmCliente")
         Else
            Me.NmCliente = String.Empty
         End If            
         If drUsuarioCliente("No_CheckSum") IsNot DBNull.Value Then
            Me.NoCheckSum = drUsuarioCliente("No_CheckSum")
         Else
            Me.NoCheckSum = Nothing
         End If            
      End If
      ' Reset after the load because every setter above may have raised it.
      _icFoiAtualizado = False
   Catch ex As Exception
      Throw ex
   Finally
       ' Closed in Finally so the reader is released even when a column read throws.
       If drUsuarioCliente IsNot Nothing Then
         drUsuarioCliente.Close()
       End If          
   End Try
End Sub
''' <summary>
''' Salva o objeto UsuarioCliente atual, verificando se a operação dever ser uma
''' inclusão/alteração/exclusão
''' </summary>
Friend Sub _salvar()
   Try
      If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
         _incluir()
      ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
         _alterar()
      Else
         ' For any mode other than Incluir or Alterar, an existing IdUsuarioCliente means
         ' update, otherwise insert.
         Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
         If dal._existe(Me.BDados, MyClass.IdUsuarioCliente) Then            
            _alterar()
         else
            _incluir()
         End If
      End If  
   Catch ex As Exception
      Throw ex
   End Try
End Sub

''' <summary>
''' Grava o estado atual do objeto UsuarioCliente no banco de dados
''' </summary>
Friend Function _incluir() As Integer
   Try
      Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
      If Me.IdUsuarioCliente = 0 Then Me.IdUsuarioCliente = _consultarIdentificadorUsuarioCliente(dal)
      
      ''Validação da inclusão do usuario do cliente
      _validar()

      'Incluindo o Registro com as informações passadas         
      dal._incluir(Me.BDados, Me)
   Catch ex As Exception
      Throw ex
   End Try
   Return Me.IdUsuarioCliente

End Function

''' <summary>
''' Altera o estado atual do objeto UsuarioCliente no banco de dados
''' </summary>
Friend Function _alterar()
   ' Validation, including the checksum in Alterar mode, comes before the comparison. The write
   ' happens only if some compared field differs from the stored record.
   Try
      ''Validação da Alteração do usuario do cliente
      _validar()

      'Verificando se o registro foi alterado
      Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
      Dim ocorreuAlteracoes As Boolean = _registroFoiAlterado()
      If ocorreuAlteracoes Then
         'Alterando o Registro com as informações passadas
         dal._alterar(Me.BDados, Me)
      End If
   Catch ex As Exception
      Throw ex
   End Try
End Function   
Friend Sub _excluir()
   Try
      ' Removes by IdUsuarioCliente only. There is no validation and no checksum check before
      ' deleting.
      Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
      dal._excluir(Me.BDados, IdUsuarioCliente)
   Catch ex As Exception
      Throw ex
   End Try
End Sub

#Region "Funçõs Auxiliares"
''' <summary>
''' Verifica se o objeto cadastrado no banco sofreu alterações com o objeto atual
''' </summary>
Friend Function _registroFoiAlterado() As Boolean
   'Consulta o Objeto Cadastro
   Dim usuarioClienteConsultado As UsuarioClienteBO = _clonarObjeto()
   ' The clone is refilled from the database by its key. When no row is found it keeps the
   ' copied values, so no change is reported.
   usuarioClienteConsultado._consultar()

   'Compara os objeto com o consultado.
   Return Not _objetoEIgual(usuarioClienteConsultado)
End Function
''' <summary>
''' Realiza o clone do Objeto Atual
''' </summary>   
Friend Function _clonarObjeto() As UsuarioClienteBO
   ' Copies the five fields that _objetoEIgual checks. NmCliente and NoCheckSum are left out of
   ' both copy and comparison.
   Dim usuarioClienteClone As New UsuarioClienteBO(Me.BDados)

   With usuarioClienteClone
      .DsEmail = Me.DsEmail
      .DsTelefone = Me.DsTelefone
      .IdCliente = Me.IdCliente
      .IdUsuarioCliente = Me.IdUsuarioCliente
      .NmUsuarioCliente = Me.NmUsuarioCliente
   End With

   Return usuarioClienteClone
End Function

''' <summary>
''' Compara os dois objetos ''UsuarioClienteBO'' o atual com o passado por parametro.
''' </summary>
''' <param name="UsuarioClienteBO">Objeto que será comparado com o atual</param>
''' <returns>Retorna Verdadeiro para caso todo o estado do objeto esteja igual, se tiver campos diferentes retorna Falso.</returns>
Friend Function _objetoEIgual(ByVal UsuarioClienteBO As UsuarioClienteBO) As Boolean
   ' Stops at the first mismatch. An edit only to NmCliente is therefore not seen as a change
   ' and is not written.
   With UsuarioClienteBO

      If Not .DsEmail = MyClass.DsEmail Then
         Return False
      ElseIf Not .DsTelefone = MyClass.DsTelefone Then
         Return False
      ElseIf Not .IdCliente = MyClass.IdCliente Then
         Return False
      ElseIf Not .IdUsuarioCliente = MyClass.IdUsuarioCliente Then
         Return False
      ElseIf Not .NmUsuarioCliente = MyClass.NmUsuarioCliente Then
         Return False
      End If
      'Nenhum Diferença encontrada então o objeto é igual
      Return True
   End With

End Function

''' <summary>
''' Consulta o Identificador de UsuarioCliente
''' </summary>
''' <param name="dal">DAL de UsuarioCliente</param>
''' <returns>Identificador do UsuarioCliente Cadastrado</returns>
Private Function _consultarIdentificadorUsuarioCliente(ByRef dal As IUsuarioClienteDAL) As Integer
   Return dal._consultarIdentificador(Me.BDados)
End Function

Private Sub _validar()
   Dim dal As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
   'Criando variaveis de validação.
   Dim noValidacao As New List(Of ExceptionValidacaoVO)
   Dim icErroEncontrado As Boolean = False

   ' Only Alterar mode compares checksums. Example: stored value 12 and object holding 9 adds
   ' the outdated-record error.
   If MyClass.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
      Dim noCheckSumTemp As Integer = dal._obterNoCheckSum(Me.BDados, Me.IdUsuarioCliente)
      If noCheckSumTemp <> Me.NoCheckSum Then
         noValidacao.Add(New ExceptionValidacaoVO("IdUsuarioCliente", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
         icErroEncontrado = True
      End If
   End If      

   ' Zero counts as missing for both identifiers.
   If MyClass.IdUsuarioCliente = Nothing Then         
      noValidacao.Add(New ExceptionValidacaoVO("IdUsuarioCliente", "Obrigatório"))
      icErroEncontrado = True
   End If      
   If MyClass.IdCliente = Nothing Then         
      noValidacao.Add(New ExceptionValidacaoVO("IdCliente", "Obrigatório"))
      icErroEncontrado = True
   End If      
   If MyClass.NmUsuarioCliente = String.Empty Then         
      noValidacao.Add(New ExceptionValidacaoVO("NmUsuarioCliente", "Obrigatório"))
      icErroEncontrado = True
   End If      

   ' Errors are gathered before throwing, so the caller receives every failed field in one
   ' ErroValidacaoException.
   If icErroEncontrado Then
       Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", MyClass.IdUsuarioCliente.ToString), Nothing, noValidacao)
   End If
End Sub

#End Region

#End Region

End Class
