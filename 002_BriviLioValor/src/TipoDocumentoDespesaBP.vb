' Implements the business layer for expense document types. Records are read through a DAL
' obtained from FabricaDeDados, and each reader row becomes a TipoDocumentoDespesaBO. Save,
' insert, update and delete work is handed to the BO itself after it is bound to this class's
' BancoDeDados. Each public method opens the shared connection, runs the permission check and
' closes the connection in Finally, while the Friend variants expect the caller to have opened it
' already. Batch saves and deletes reopen the connection inside a new TransactionScope, so the
' items commit together or not at all.
Option Explicit On
Option Strict On
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports System.Data.Common
Public Class TipoDocumentoDespesaBP

   ''' <summary>
   ''' Always throws, so an instance can only be built by passing a module and a user, or an
   ''' existing BancoDeDados.
   ''' </summary>
   Sub New()
      Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoDocumentoDespesaBP sem informar o módulo do Sistema")
   End Sub

   Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema,
           ByRef UsuarioVO As UsuarioVO)
      ' Each listed module gets a BancoDeDados built for that same module with an empty second
      ' argument; a module value outside these cases matches no branch and leaves _BDados as
      ' Nothing.
      Select Case NoModuloSistema
         Case Enumerador.ModuloSistema.Valor
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.Valor, "")
         Case Enumerador.ModuloSistema.ValorGerencialMedico
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorGerencialMedico, "")
         Case Enumerador.ModuloSistema.ValorGerencialMedicoDesktop
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorGerencialMedicoDesktop, "")
         Case Enumerador.ModuloSistema.ValorPDV
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorPDV, "")
         Case Enumerador.ModuloSistema.ValorServer
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorServer, "")
         Case Enumerador.ModuloSistema.ValorContaOnline
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorContaOnline, "")
         Case Enumerador.ModuloSistema.ValorBackOfficeOnLine
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBackOfficeOnLine, "")
         Case Enumerador.ModuloSistema.ValorCadastrosOnLine
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCadastrosOnLine, "")
         Case Enumerador.ModuloSistema.ValorTarefasAdministrativas
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorTarefasAdministrativas, "")
         Case Enumerador.ModuloSistema.ValorBusinessIntelligence
            _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorBusinessIntelligence, "")
      End Select
      _usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Lets code in the same assembly reuse an already built BancoDeDados, so this class and its
   ''' caller work over the same database object instead of creating a new one from a module.
   ''' </summary>
   Friend Sub New(ByRef BDados As BancoDeDados,
                  ByRef UsuarioVO As UsuarioVO)
      _BDados = BDados
      _usuarioVO = UsuarioVO
   End Sub

   ''' <summary>
   ''' Shared by every method here and handed to each BO through DefinirBDados, so BOs read and
   ''' write over the same connection that this class opens and closes.
   ''' </summary>
   Private _BDados As BancoDeDados
   Public ReadOnly Property BDados As BancoDeDados
      Get
         Return _BDados
      End Get
   End Property

   Private _usuarioVO As UsuarioVO
   Public ReadOnly Property usuarioVO As UsuarioVO
      Get
         Return _usuarioVO
      End Get
   End Property

   Public Event AndamentoTipoDocumentoDespesa(ByVal DsAndamento As String)
#Region "Consultar"
   ''' <summary>
   ''' Realiza a consulta da TipoDocumentoDespesa
   ''' </summary>
   ''' <param name="IcUtilizadoEmFolha">True mostra somente os ativos false tras apenas os inativos</param>
   Public Function Consultar(Optional ByVal CdTipoDocumentoDespesa As Int32 = 0,
                             Optional ByVal IcUtilizadoEmFolha As Boolean = True) As List(Of TipoDocumentoDespesaBO)
      Dim TipoDocumentoDespesaDAL As ITipoDocumentoDespesaDAL = FabricaDeDados.FabricarTipoDocumentoDespesaDAL
      Dim Rst As System.Data.Common.DbDataReader = Nothing
      Dim TipoDocumentoDespesaBO As New List(Of TipoDocumentoDespesaBO)
      Try
         ' The connection is opened before the permission check because _acessoPermitido looks up
         ' the user through BDados.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         ' CInt on a Boolean gives -1 for True and 0 for False, so a call with no arguments passes
         ' code 0 and flag -1 to the DAL; how the DAL filters on those values is decided there.
         Rst = TipoDocumentoDespesaDAL._consultar(BDados, CdTipoDocumentoDespesa, CInt(IcUtilizadoEmFolha))
         While Rst.Read
            Dim TipoDocumentoDespesaObj As New TipoDocumentoDespesaBO(BDados)
            With TipoDocumentoDespesaObj
               ' Each column is checked for DBNull before conversion: a null code or flag is set
               ' to Nothing, which gives the property type's default value, a null name becomes an
               ' empty string and a null checksum becomes 0, so no BO keeps a DBNull.
               If Not Rst("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                  .CdTipoDocumentoDespesa = CInt(Rst("Cd_TipoDocumentoDespesa"))
               Else
                  .CdTipoDocumentoDespesa = Nothing
               End If
               If Not Rst("Ic_UtilizadoEmFolha") Is DBNull.Value Then
                  .IcUtilizadoEmFolha = CBool(Rst("Ic_UtilizadoEmFolha"))
               Else
                  .IcUtilizadoEmFolha = Nothing
               End If
               If Not Rst("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                  .NmTipoDocumentoDespesa = CStr(Rst("Nm_TipoDocumentoDespesa"))
               Else
                  .NmTipoDocumentoDespesa = String.Empty
               End If
               If Not Rst("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CInt(Rst("No_CheckSum"))
               Else
                  .NoCheckSum = 0
               End If
            End With
            ' One BO per row, in reader order; when no row matches, the method returns an empty
            ' list rather than Nothing.
            TipoDocumentoDespesaBO.Add(TipoDocumentoDespesaObj)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         ' Runs on success and on failure alike, so the connection opened above is released even
         ' when the permission check or a column conversion throws.
         BDados.FecharConexao()
         If Not Rst Is Nothing Then Rst.Close()
      End Try
      Return TipoDocumentoDespesaBO
   End Function
   ''' <summary>
   ''' Realiza a consulta de uma TipoDocumentoDespesa através do código
   ''' </summary>
   ''' <param name="CdTipoDocumentoDespesa">Código da TipoDocumentoDespesa para consulta</param>
   Public Function Obter(ByRef CdTipoDocumentoDespesa As Int32) As TipoDocumentoDespesaBO
      ' A code of 0 is rejected before any connection is opened, since it cannot identify a single
      ' record.
      If CdTipoDocumentoDespesa = 0 Then Throw New Exception("Erro na consulta da TipoDocumentoDespesa, não foi informado o código para pesquisa")
      Dim TipoDocumentoDespesaDAL As ITipoDocumentoDespesaDAL = FabricaDeDados.FabricarTipoDocumentoDespesaDAL
      Dim Rst As System.Data.Common.DbDataReader
      Dim TipoDocumentoDespesaBO As TipoDocumentoDespesaBO = Nothing
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         Rst = TipoDocumentoDespesaDAL._obter(BDados, CdTipoDocumentoDespesa)
         ' Only the first row is read; if the DAL returns none, the result stays Nothing, so
         ' callers must test for Nothing rather than expect an exception.
         If Rst.Read Then
            Dim TipoDocumentoDespesaObj As New TipoDocumentoDespesaBO(BDados)
            With TipoDocumentoDespesaObj
               If Not Rst("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                  .CdTipoDocumentoDespesa = CInt(Rst("Cd_TipoDocumentoDespesa"))
               Else
                  .CdTipoDocumentoDespesa = Nothing
               End If
               If Not Rst("Ic_UtilizadoEmFolha") Is DBNull.Value Then
                  .IcUtilizadoEmFolha = CBool(Rst("Ic_UtilizadoEmFolha"))
               Else
                  .IcUtilizadoEmFolha = Nothing
               End If
               If Not Rst("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                  .NmTipoDocumentoDespesa = CStr(Rst("Nm_TipoDocumentoDespesa"))
               Else
                  .NmTipoDocumentoDespesa = String.Empty
               End If
               If Not Rst("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CInt(Rst("No_CheckSum"))
               Else
                  .NoCheckSum = 0
               End If
            End With
            TipoDocumentoDespesaBO = TipoDocumentoDespesaObj
         End If
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
         If Not Rst Is Nothing Then Rst.Close()
      End Try
      Return TipoDocumentoDespesaBO
   End Function
#End Region
#Region "Métodos Friend"
#Region "Consultar"
   ''' <summary>
   ''' Realiza a consulta da TipoDocumentoDespesa
   ''' </summary>
   ''' <param name="IcUtilizadoEmFolha">True mostra somente os ativos false tras apenas os inativos</param>
   Friend Function _consultar(Optional ByVal CdTipoDocumentoDespesa As Int32 = 0,
                              Optional ByVal IcUtilizadoEmFolha As Boolean = True) As List(Of TipoDocumentoDespesaBO)
      ' Same mapping as Consultar but without opening or closing the connection: the caller must
      ' already have BDados open, which lets this run inside the caller's own connection or
      ' transaction.
      Dim TipoDocumentoDespesaDAL As ITipoDocumentoDespesaDAL = FabricaDeDados.FabricarTipoDocumentoDespesaDAL
      Dim Rst As System.Data.Common.DbDataReader = Nothing
      Dim TipoDocumentoDespesaBO As New List(Of TipoDocumentoDespesaBO)
      Try
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         Rst = TipoDocumentoDespesaDAL._consultar(BDados, CdTipoDocumentoDespesa, CInt(IcUtilizadoEmFolha))
         While Rst.Read
            Dim TipoDocumentoDespesaObj As New TipoDocumentoDespesaBO(BDados)
            With TipoDocumentoDespesaObj
               If Not Rst("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                  .CdTipoDocumentoDespesa = CInt(Rst("Cd_TipoDocumentoDespesa"))
               Else
                  .CdTipoDocumentoDespesa = Nothing
               End If
               If Not Rst("Ic_UtilizadoEmFolha") Is DBNull.Value Then
                  .IcUtilizadoEmFolha = CBool(Rst("Ic_UtilizadoEmFolha"))
               Else
                  .IcUtilizadoEmFolha = Nothing
               End If
               If Not Rst("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                  .NmTipoDocumentoDespesa = CStr(Rst("Nm_TipoDocumentoDespesa"))
               Else
                  .NmTipoDocumentoDespesa = String.Empty
               End If
               If Not Rst("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CInt(Rst("No_CheckSum"))
               Else
                  .NoCheckSum = 0
               End If
            End With
            TipoDocumentoDespesaBO.Add(TipoDocumentoDespesaObj)
         End While
      Catch ex As Exception
         Throw ex
      Finally
         ' Only the reader is closed here; the connection stays in whatever state the caller left
         ' it.
         If Not Rst Is Nothing Then Rst.Close()
      End Try
      Return TipoDocumentoDespesaBO
   End Function
   ''' <summary>
   ''' Realiza a consulta de uma TipoDocumentoDespesa através do código
   ''' </summary>
   ''' <param name="CdTipoDocumentoDespesa">Código da TipoDocumentoDespesa para consulta</param>
   Friend Function _obter(ByRef CdTipoDocumentoDespesa As Int32) As TipoDocumentoDespesaBO
      ' Like Obter, rejects code 0 first; unlike Obter, it relies on an already open BDados and
      ' returns Nothing when no row exists.
      If CdTipoDocumentoDespesa = 0 Then Throw New Exception("Erro na consulta da TipoDocumentoDespesa, não foi informado o código para pesquisa")
      Dim TipoDocumentoDespesaDAL As ITipoDocumentoDespesaDAL = FabricaDeDados.FabricarTipoDocumentoDespesaDAL
      Dim Rst As System.Data.Common.DbDataReader
      Dim TipoDocumentoDespesaBO As TipoDocumentoDespesaBO = Nothing
      Try
         If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
         Rst = TipoDocumentoDespesaDAL._obter(BDados, CdTipoDocumentoDespesa)
         If Rst.Read Then
            Dim TipoDocumentoDespesaObj As New TipoDocumentoDespesaBO(BDados)
            With TipoDocumentoDespesaObj
               If Not Rst("Cd_TipoDocumentoDespesa") Is DBNull.Value Then
                  .CdTipoDocumentoDespesa = CInt(Rst("Cd_TipoDocumentoDespesa"))
               Else
                  .CdTipoDocumentoDespesa = Nothing
               End If
               If Not Rst("Ic_UtilizadoEmFolha") Is DBNull.Value Then
                  .IcUtilizadoEmFolha = CBool(Rst("Ic_UtilizadoEmFolha"))
               Else
                  .IcUtilizadoEmFolha = Nothing
               End If
               If Not Rst("Nm_TipoDocumentoDespesa") Is DBNull.Value Then
                  .NmTipoDocumentoDespesa = CStr(Rst("Nm_TipoDocumentoDespesa"))
               Else
                  .NmTipoDocumentoDespesa = String.Empty
               End If
               If Not Rst("No_CheckSum") Is DBNull.Value Then
                  .NoCheckSum = CInt(Rst("No_CheckSum"))
               Else
                  .NoCheckSum = 0
               End If
            End With
            TipoDocumentoDespesaBO = TipoDocumentoDespesaObj
         End If
      Catch ex As Exception
         Throw ex
      Finally
         If Not Rst Is Nothing Then Rst.Close()
      End Try
      Return TipoDocumentoDespesaBO
   End Function
#End Region
#End Region
#Region "Salvar"
   ''' <summary>
   ''' Grava um objeto do tipo List(Of TipoDocumentoDespesaBO)
   ''' </summary>
   ''' <param name="TipoDocumentoDespesaBO">Lista do tipo TipoDocumentoDespesaBO</param>
   Public Sub Salvar(ByRef TipoDocumentoDespesaBO As List(Of TipoDocumentoDespesaBO))
      Try
         ' The permission check runs on its own short-lived connection, which is closed before the
         ' transaction starts, so the connection used for saving is opened only once the new scope
         ' exists.
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         BDados.FecharConexao()
         ' RequiresNew starts an independent transaction even when the caller already has one, so
         ' these saves commit or roll back apart from any outer work.
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            For Each oBancoDeDadosBO As TipoDocumentoDespesaBO In TipoDocumentoDespesaBO
               ' Only BOs flagged by FoiAtualizado are written; unchanged items in the list are
               ' skipped and keep whatever BancoDeDados they had before.
               If oBancoDeDadosBO.FoiAtualizado Then
                  oBancoDeDadosBO.DefinirBDados(BDados)
                  oBancoDeDadosBO._salvar()
               End If
            Next
            ' Complete marks the scope to commit when it is disposed at End Using; if any _salvar
            ' throws first, Complete is never reached and disposal rolls the batch back, so a
            ' failure on the third of five changed items keeps none of the five.
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         ' Closes the connection reopened inside the scope, after the scope itself has already
         ' been disposed.
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Salva uma instância do tipo TipoDocumentoDespesaBO
   ''' </summary>
   ''' <param name="TipoDocumentoDespesaBO">Objeto preenchido para gravação</param>
   Public Sub Salvar(ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
         BDados.FecharConexao()
         ' A single item still gets its own RequiresNew scope, so all the work _salvar performs
         ' commits or rolls back as one unit.
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ' DefinirBDados runs before _salvar so the BO writes through the connection opened
            ' inside the scope rather than one it held before.
            TipoDocumentoDespesaBO.DefinirBDados(BDados)
            TipoDocumentoDespesaBO._salvar()
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
#End Region
#Region "Incluir"
   ''' <summary>
   ''' Inicializa a uma TipoDocumentoDespesaBO 
   ''' </summary>
   Public Function Novo() As TipoDocumentoDespesaBO
      ' Checks the Alterar permission, not Incluir, then returns a BO bound to this BDados;
      ' Finally closes the connection as the method returns, so the new BO holds a closed
      ' BancoDeDados until a later call reopens it.
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         Return New TipoDocumentoDespesaBO(BDados)
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function
   ''' <summary>
   ''' Inclui uma nova instância do tipo TipoDocumentoDespesaBO
   ''' </summary>
   ''' <param name="TipoDocumentoDespesa">Objeto preenchido para inserção</param>
   Public Function Incluir(ByRef TipoDocumentoDespesa As TipoDocumentoDespesaBO) As Int32
      ' Unlike Salvar and Excluir, no TransactionScope is opened here, so _incluir runs on the
      ' plain connection; its Int32 result is returned unchanged to the caller.
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
         TipoDocumentoDespesa.DefinirBDados(BDados)
         Return TipoDocumentoDespesa._incluir()
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Function
#End Region
#Region "Alterar"
   ''' <summary>
   ''' Altera uma nova instância do tipo TipoDocumentoDespesaBO
   ''' </summary>
   ''' <param name="TipoDocumentoDespesa">Objeto preenchido para alteração</param>
   Public Sub Alterar(ByRef TipoDocumentoDespesa As TipoDocumentoDespesaBO)
      ' Also runs without a TransactionScope, directly on the connection opened at the start of
      ' this method.
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
         TipoDocumentoDespesa.DefinirBDados(BDados)
         TipoDocumentoDespesa._alterar()
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
#End Region
#Region "Excluir"
   ''' <summary>
   ''' Exclui uma lista TipoDocumentoDespesaBO do sistema
   ''' </summary>
   ''' <param name="TipoDocumentoDespesaBO">Objeto contendo a lista de TipoDocumentoDespesaBO a serem excluidas do sistema</param>
   ''' <param name="IcSincronizando">Indica se a chamada foi disparada durante uma rotina de sincronização de dados</param>
   Public Sub Excluir(ByRef TipoDocumentoDespesaBO As List(Of TipoDocumentoDespesaBO),
                      Optional ByVal IcSincronizando As Boolean = False)
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         BDados.FecharConexao()
         ' All deletions share one RequiresNew scope, so if any _excluir throws, none of the
         ' list's deletions are committed.
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            ' Every item in the list is deleted regardless of any change flag, unlike the list
            ' form of Salvar.
            For Each TipoDocumentoDespesa As TipoDocumentoDespesaBO In TipoDocumentoDespesaBO
               TipoDocumentoDespesa.DefinirBDados(BDados)
               TipoDocumentoDespesa._excluir()
            Next
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
   ''' <summary>
   ''' Exclui uma instância do tipo TipoDocumentoDespesaBO do sistema
   ''' </summary>
   ''' <param name="TipoDocumentoDespesaBO">ObjeTipoDocumentoDespesa contendo a instância de TipoDocumentoDespesaBO a ser excluida do sistema</param>
   ''' <param name="IcSincronizando">Indica se a chamada foi disparada durante uma rotina de sincronização de dados</param>
   Public Sub Excluir(ByRef TipoDocumentoDespesaBO As TipoDocumentoDespesaBO,
                      Optional ByVal IcSincronizando As Boolean = False)
      ' Same sequence as the list form: the check runs on a short-lived connection, then the
      ' delete runs inside a fresh RequiresNew scope on a reopened connection.
      Try
         BDados.AbrirConexao()
         If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
         BDados.FecharConexao()
         Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
            BDados.AbrirConexao()
            TipoDocumentoDespesaBO.DefinirBDados(BDados)
            TipoDocumentoDespesaBO._excluir()
            ts.Complete()
         End Using
      Catch ex As Exception
         Throw ex
      Finally
         BDados.FecharConexao()
      End Try
   End Sub
#End Region
#Region "Métodos Privados"
   ''' <summary>
   ''' Resolves the user through Contexto with this class's usuarioVO and BDados, which is why
   ''' callers open the connection first; each of the five known action names yields True and any
   ''' other name throws ErroGenericoException, so the method never returns False.
   ''' </summary>
   Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
      Dim oRetorno As Boolean = False
      Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
      Select Case dsMetodo
         Case "Consultar"
            oRetorno = True
         Case "Incluir"
            oRetorno = True
         Case "Alterar"
            oRetorno = True
         Case "Excluir"
            oRetorno = True
         Case "Imprimir"
            oRetorno = True
         Case Else
            ' An unknown action name is treated as an error rather than a denial, so a misspelled
            ' name such as "Salva" throws here instead of returning False.
            Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
      End Select
      Return oRetorno
   End Function
#End Region
End Class
