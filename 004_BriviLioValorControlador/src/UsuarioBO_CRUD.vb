Imports BriviLio.Valor.Comum
Imports System.Data.Common

Partial Public Class UsuarioBO 

#Region " Funções de CRUD "

Friend Sub _consultar()
' A nonzero IdUsuario is required. When no row is found the fields stay as they were, but
' the change flag is still cleared.
If Me.IdUsuario = Nothing Then
   Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
End If
Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
Dim drUsuario As DbDataReader = Nothing
Try 
   drUsuario = dal._consultar(Me.BDados, Me.IdUsuario, 0, "")
   If drUsuario.Read Then
      If drUsuario("DsHashSenha") IsNot DBNull.Value Then
         Me.DsHashSenha = drUsuario("DsHashSenha")
      Else
         Me.DsHashSenha = String.Empty
      End If            
      If drUsuario("IdGrupoUsuario") IsNot DBNull.Value Then
         Me.IdGrupoUsuario = drUsuario("IdGrupoUsuario")
      Else
         Me.IdGrupoUsuario = Nothing
      End If            
      If drUsuario("IdUsuario") IsNot DBNull.Value Then
         Me.IdUsuario = drUsuario("IdUsuario")
      Else
         Me.IdUsuario = Nothing
      End If            
      If drUsuario("NmUsuario") IsNot DBNull.Value Then
         Me.NmUsuario = drUsuario("NmUsuario")
      Else
         Me.NmUsuario = String.Empty
      End If            
      If drUsuario("NmGrupoUsuario") IsNot DBNull.Value Then
         Me.NmGrupoUsuario = drUsuario("NmGrupoUsuario")
      Else
         Me.NmGrupoUsuario = String.Empty
      End If            
      If drUsuario("No_CheckSum") IsNot DBNull.Value Then
         Me.NoCheckSum = drUsuario("No_CheckSum")
      Else
         Me.NoCheckSum = Nothing
      End If            
   End If
   ' Cleared after loading because the setters above set it while copying the row.
   _icFoiAtualizado = False
Catch ex As Exception
   Throw ex
Finally
    ' The reader is closed even when reading fails.
    If drUsuario IsNot Nothing Then
      drUsuario.Close()
    End If          
End Try
End Sub
''' <summary>
''' Salva o objeto Usuario atual, verificando se a operação dever ser uma
''' inclusão/alteração/exclusão
''' </summary>
Friend Sub _salvar()
Try
   If Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Incluir Then
      _incluir()
   ElseIf Me.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
      _alterar()
   Else
      ' Any mode other than Incluir or Alterar decides by asking whether a record with this
      ' IdUsuario already exists.
      Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
      If dal._existe(Me.BDados, MyClass.IdUsuario) Then            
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
''' Grava o estado atual do objeto Usuario no banco de dados
''' </summary>
Friend Function _incluir() As Integer
Try
   ' The identifier is fetched before validating because validation rejects an IdUsuario of
   ' 0.
   Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
   ''Obter o identificador do registro
   Me.IdUsuario = _consultarIdentificadorUsuario(dal)
   
   ''Validação da inclusão do usuario
   _validar()

   'Incluindo o Registro com as informações passadas         
   dal._incluir(Me.BDados, Me)
Catch ex As Exception
   Throw ex
End Try

End Function

''' <summary>
''' Altera o estado atual do objeto Usuario no banco de dados
''' </summary>
Friend Function _alterar()
' Validation runs first, so a stale checksum stops the update before the stored record is
' read back. A record equal to the stored one is not written.
Try
   ''Validação da Alteração do usuario
   _validar()

   'Verificando se o registro foi alterado
   Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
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
   ' Deletes by IdUsuario alone, with no validation or checksum check.
   Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
   dal._excluir(Me.BDados, IdUsuario)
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
Dim usuarioConsultado As UsuarioBO = _clonarObjeto()
' The clone is reloaded by its IdUsuario. If no row exists it keeps the copied values, and
' the comparison reports no change.
usuarioConsultado._consultar()

'Compara os objeto com o consultado.
Return Not _objetoEIgual(usuarioConsultado)
End Function
''' <summary>
''' Realiza o clone do Objeto Atual
''' </summary>   
Friend Function _clonarObjeto() As UsuarioBO
' Copies only the four fields that _objetoEIgual compares. NmGrupoUsuario and NoCheckSum are
' not copied.
Dim usuarioClone As New UsuarioBO(Me.BDados)

With usuarioClone
   .DsHashSenha = Me.DsHashSenha
   .IdGrupoUsuario = Me.IdGrupoUsuario
   .IdUsuario = Me.IdUsuario
   .NmUsuario = Me.NmUsuario
End With

Return usuarioClone
End Function

''' <summary>
''' Compara os dois objetos ''UsuarioBO'' o atual com o passado por parametro.
''' </summary>
''' <param name="UsuarioBO">Objeto que será comparado com o atual</param>
''' <returns>Retorna Verdadeiro para caso todo o estado do objeto esteja igual, se tiver campos diferentes retorna Falso.</returns>
Friend Function _objetoEIgual(ByVal UsuarioBO As UsuarioBO) As Boolean
' Returns at the first differing field. NmGrupoUsuario and NoCheckSum take no part in the
' comparison.
With UsuarioBO

   If Not .DsHashSenha = MyClass.DsHashSenha Then
      Return False
   ElseIf Not .IdGrupoUsuario = MyClass.IdGrupoUsuario Then
      Return False
   ElseIf Not .IdUsuario = MyClass.IdUsuario Then
      Return False
   ElseIf Not .NmUsuario = MyClass.NmUsuario Then
      Return False
   End If
   'Nenhum Diferença encontrada então o objeto é igual
   Return True
End With

End Function

''' <summary>
''' Consulta o Identificador de Usuario
''' </summary>
''' <param name="dal">DAL de Usuario</param>
''' <returns>Identificador do Usuario Cadastrado</returns>
Private Function _consultarIdentificadorUsuario(ByRef dal As IUsuarioDAL) As Integer
Return dal._consultarIdentificador(Me.BDados)
End Function

Private Sub _validar()
Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
'Criando variaveis de validação.
Dim noValidacao As New List(Of ExceptionValidacaoVO)
Dim icErroEncontrado As Boolean = False

' The checksum check runs only in Alterar mode, so an update chosen in _salvar by the
' existence check skips it. Example: stored checksum 7, object loaded with 5, so the update
' is rejected.
If MyClass.NoEdicaoObjeto = Enumerador.TipoEdicao.Alterar Then
   Dim noCheckSumTemp As Integer = dal._obterNoCheckSum(Me.BDados, Me.IdUsuario)
   If noCheckSumTemp <> Me.NoCheckSum Then
      noValidacao.Add(New ExceptionValidacaoVO("IdUsuario", "Esta alteração não é permitido pois o registro esta desatualizado 'Obtenha uma nova pesquisa antes de alteralo'"))
      icErroEncontrado = True
   End If
End If      

If MyClass.IdUsuario = Nothing Then         
   noValidacao.Add(New ExceptionValidacaoVO("IdUsuario", "Obrigatório"))
   icErroEncontrado = True
End If      
If MyClass.NmUsuario = String.Empty Then         
   noValidacao.Add(New ExceptionValidacaoVO("NmUsuario", "Obrigatório"))
   icErroEncontrado = True
End If      
If MyClass.IdGrupoUsuario = Nothing Then         
   noValidacao.Add(New ExceptionValidacaoVO("IdGrupoUsuario", "Obrigatório"))
   icErroEncontrado = True
End If      
If MyClass.DsHashSenha = String.Empty Then         
   noValidacao.Add(New ExceptionValidacaoVO("DsHashSenha", "Obrigatório"))
   icErroEncontrado = True
End If      

' Every missing field is collected first, so one exception lists all errors.
If icErroEncontrado Then
    Throw New ErroValidacaoException(String.Format("Erro na validação da {0}", MyClass.IdUsuario.ToString), Nothing, noValidacao)
End If
End Sub

Friend Function _obter(Optional ByVal IdUsuario As Integer = Nothing, _
                    Optional ByVal NmUsuario As String = "") As UsuarioBO
Dim dal As IUsuarioDAL = FabricaDeDados.FabricarUsuarioDAL
' At least one key is required. An IdUsuario of 0 together with an empty name is rejected.
If IdUsuario = Nothing And NmUsuario = "" Then
   Throw New Exception("Erro na consulta da Usuario, não foi informado o código para pesquisa")
End If
Dim drUsuario As DbDataReader = Nothing
Dim usuario As UsuarioBO = Nothing
Try 
   drUsuario = dal._obter(Me.BDados, IdUsuario, NmUsuario)
   If drUsuario.Read Then
      ' A new object is built instead of filling this one. It keeps the change flag set by
      ' the setters and NoCheckSum 0, since No_CheckSum is not read.
      Dim UsuarioAuxiliar As New UsuarioBO(Me.BDados)

      With UsuarioAuxiliar
         If drUsuario("IdUsuario") IsNot DBNull.Value Then
            .IdUsuario = drUsuario("IdUsuario")
         Else
            .IdUsuario = Nothing
         End If               
         If drUsuario("DsHashSenha") IsNot DBNull.Value Then
            .DsHashSenha = drUsuario("DsHashSenha")
         Else
            .DsHashSenha = String.Empty
         End If               
         If drUsuario("IdGrupoUsuario") IsNot DBNull.Value Then
            .IdGrupoUsuario = drUsuario("IdGrupoUsuario")
         Else
            .IdGrupoUsuario = Nothing
         End If               
         If drUsuario("NmUsuario") IsNot DBNull.Value Then
            .NmUsuario = drUsuario("NmUsuario")
         Else
            .NmUsuario = String.Empty
         End If
         If drUsuario("NmGrupoUsuario") IsNot DBNull.Value Then
            .NmGrupoUsuario = drUsuario("NmGrupoUsuario")
         Else
            .NmGrupoUsuario = String.Empty
         End If
         
      End With
      usuario = UsuarioAuxiliar
   End If
Catch ex As Exception
   Throw ex
Finally
    If drUsuario IsNot Nothing Then
      drUsuario.Close()
    End If
End Try
' Nothing when no row matches.
Return usuario
End Function
#End Region

#End Region

End Class
