' Provides the business layer for NCM chapter records, reading rows through a data-access object
' from FabricaDeDados and saving, inserting, changing or deleting through NCMCapituloBO itself.
' One BancoDeDados, chosen in the constructor, is shared by every method and handed to each BO, so
' all work runs on that one connection. Public methods open the connection, check the permission
' through _acessoPermitido, do the work and close it in Finally. Batch saves and deletes run
' inside a new TransactionScope, while the Friend _consultar and _obter leave opening and closing
' to the caller.
Imports BriviLio.Valor.Comum
Imports System.Data.Common
Imports System.Transactions

Public Class NCMCapituloBP
  ''' <summary>
  ''' Shared by every method and passed to each NCMCapituloBO, so BOs built here run their SQL
  ''' through the same connection.
  ''' </summary>
  Private _BDados As BancoDeDados
  Private _usuarioVO As Comum.UsuarioVO


  Public Sub New()
    ' Blocks parameterless construction, because without a module there is no BancoDeDados to work
    ' with.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe NCMCapituloBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Builds a BancoDeDados for the given module, always with an empty second argument. A module not
  ''' listed in the Select leaves _BDados as Nothing.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
            Select Case NoModuloSistema
                Case Enumerador.ModuloSistema.CTe
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
                Case Enumerador.ModuloSistema.Ponto
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
                Case Enumerador.ModuloSistema.MDFe
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
                Case Enumerador.ModuloSistema.ContabilEFiscal
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContabilEFiscal, "")
                Case Enumerador.ModuloSistema.Sincronizador
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.Sincronizador, "")
                Case Enumerador.ModuloSistema.SincronizadorWS
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorWS, "")
                Case Enumerador.ModuloSistema.SincronizadorOFX
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.SincronizadorOFX, "")
                Case Enumerador.ModuloSistema.WSTributos
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.WSTributos, "")
                Case Enumerador.ModuloSistema.NFSe
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
                Case Enumerador.ModuloSistema.PAF
                    _BDados = New BancoDeDados(Enumerador.ModuloSistema.PAF, "")
            End Select
            _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Reuses a BancoDeDados the caller already holds, so this object shares the caller's connection
  ''' and any transaction it opened.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property


  Public Event AndamentoNCMCapitulo(ByVal DsAndamento As String)

  ''' <summary>
  ''' Opens the connection before the permission check, which reads the user through BDados. Each
  ''' reader row becomes one NCMCapituloBO. A DBNull column maps to a default: code 0, not
  ''' synchronized, checksum 0. An empty result gives an empty list, not Nothing.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdNCMCapitulo As Integer = -1) As List(Of NCMCapituloBO)
    Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
    Dim DR As DbDataReader = Nothing
    Dim NCMCapituloS As New List(Of NCMCapituloBO)
    Try
      BDados.AbrirConexao()
      If Not (_acessoPermitido("Consultar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' The default -1 is passed to the DAL unchanged.
      DR = NCMCapituloDAL._consultar(BDados, CdNCMCapitulo)
      While DR.Read

        Dim NCMCapitulo As New NCMCapituloBO(BDados)
        With NCMCapitulo
          If Not (DR("Cd_NCMCapitulo") Is DBNull.Value) Then .CdNCMCapitulo = DR("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not (DR("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = DR("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not (DR("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
        NCMCapituloS.Add(NCMCapitulo)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' The connection is closed on every path, including when the permission check throws.
      BDados.FecharConexao()
      If DR IsNot Nothing Then
        DR.Close()
      End If
    End Try
    Return NCMCapituloS
  End Function

  ''' <summary>
  ''' Rejects -1, the same value Consultar uses as its default. Only the first row is read, and
  ''' Nothing is returned when the query finds no row.
  ''' </summary>
  Public Function Obter(ByRef CdNCMCapitulo As Integer) As NCMCapituloBO
    If CdNCMCapitulo = -1 Then
      Throw New Exception("Erro na consulta da NCMCapitulo, não foi informado o código para pesquisa")
    End If
    Dim NCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
    Dim DR As DbDataReader
    Dim NCMCapitulo As NCMCapituloBO = Nothing
    Try
      BDados.AbrirConexao()
      If Not (_acessoPermitido("Consultar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DR = NCMCapituloDAL._obter(BDados, CdNCMCapitulo)
      If DR.Read Then

        NCMCapitulo = New NCMCapituloBO(BDados)
        With NCMCapitulo
          If Not (DR("Cd_NCMCapitulo") Is DBNull.Value) Then .CdNCMCapitulo = DR("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not (DR("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = DR("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not (DR("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With

      End If
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If DR IsNot Nothing Then
        DR.Close()
      End If
    End Try
    Return NCMCapitulo
  End Function

  ''' <summary>
  ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
  ''' have the connection open and keeps it open afterward, so this can run inside another operation
  ''' on the shared connection.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdNCMCapitulo As Integer = -1) As List(Of NCMCapituloBO)
    Dim NCMCapituloDAL As INCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
    Dim DR As DbDataReader = Nothing
    Dim NCMCapituloS As New List(Of NCMCapituloBO)
    Try
      If Not (_acessoPermitido("Consultar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DR = NCMCapituloDAL._consultar(BDados, CdNCMCapitulo)
      While DR.Read

        Dim NCMCapitulo As New NCMCapituloBO(BDados)
        With NCMCapitulo
          If Not (DR("Cd_NCMCapitulo") Is DBNull.Value) Then .CdNCMCapitulo = DR("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not (DR("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = DR("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not (DR("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With
        NCMCapituloS.Add(NCMCapitulo)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here; the connection stays with the caller.
      If DR IsNot Nothing Then
        DR.Close()
      End If
    End Try
    Return NCMCapituloS
  End Function

  ''' <summary>
  ''' Same as Obter without opening or closing the connection: -1 throws, and a missing row returns
  ''' Nothing.
  ''' </summary>
  Friend Function _obter(ByRef CdNCMCapitulo As Integer) As NCMCapituloBO
    If CdNCMCapitulo = -1 Then
      Throw New Exception("Erro na consulta da NCMCapitulo, não foi informado o código para pesquisa")
    End If
    Dim NCMCapituloDAL = FabricaDeDados.FabricarNCMCapituloDAL()
    Dim DR As DbDataReader
    Dim NCMCapitulo As NCMCapituloBO = Nothing
    Try
      If Not (_acessoPermitido("Consultar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      DR = NCMCapituloDAL._obter(BDados, CdNCMCapitulo)
      If DR.Read Then

        NCMCapitulo = New NCMCapituloBO(BDados)
        With NCMCapitulo
          If Not (DR("Cd_NCMCapitulo") Is DBNull.Value) Then .CdNCMCapitulo = DR("Cd_NCMCapitulo") Else .CdNCMCapitulo = 0
                    If Not (DR("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = DR("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not (DR("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = DR("No_CheckSum") Else .NoCheckSum = 0
                End With

      End If
    Catch ex As Exception
      Throw ex
    Finally
      If DR IsNot Nothing Then
        DR.Close()
      End If
    End Try
    Return NCMCapitulo
  End Function

  ''' <summary>
  ''' Only items whose FoiAtualizado() is True are written. For example, a list of three where one
  ''' changed issues a single _salvar. An empty list commits an empty transaction.
  ''' </summary>
  Public Sub Salvar(ByRef NCMCapituloBO As List(Of NCMCapituloBO))
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Alterar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      ' The permission check runs on its own connection, which is closed before the scope starts.
      ' The working connection is then opened inside the scope so it takes part in that
      ' transaction.
      _BDados.FecharConexao()
      ' RequiresNew starts a transaction separate from any ambient one the caller has. If any
      ' _salvar throws, Complete is skipped and disposing the scope rolls back every item saved so
      ' far.
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        _BDados.AbrirConexao()
        For Each NCMCapitulo In NCMCapituloBO
          If NCMCapitulo.FoiAtualizado() Then
            ' The BO may have been created with another BancoDeDados, so it is bound to this one
            ' before saving.
            NCMCapitulo.DefinirBDados(_BDados)
            NCMCapitulo._salvar()
          End If
        Next
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Sub


  ''' <summary>
  ''' Saves one BO inside its own new transaction without checking FoiAtualizado, so it is written
  ''' even if unchanged.
  ''' </summary>
  Public Sub Salvar(ByRef NCMCapituloBO As NCMCapituloBO)
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Alterar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      _BDados.FecharConexao()
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        _BDados.AbrirConexao()
        NCMCapituloBO.DefinirBDados(_BDados)
        NCMCapituloBO._salvar()
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Requires the "Alterar" permission rather than "Incluir". The connection is opened only for the
  ''' check. The returned BO is bound to BDados but not yet stored.
  ''' </summary>
  Public Function Novo() As NCMCapituloBO
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Alterar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ' Finally still runs after this Return, so the connection is closed before the caller gets
      ' the object.
      Return New NCMCapituloBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Returns the Integer produced by the BO's _incluir. This runs outside a TransactionScope, so it
  ''' joins whatever ambient transaction the caller has, if any.
  ''' </summary>
  Public Function Incluir(ByRef NCMCapitulo As NCMCapituloBO) As Integer
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Incluir")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      NCMCapitulo.DefinirBDados(_BDados)
      Return NCMCapitulo._incluir()
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Like Incluir, the change runs outside a TransactionScope on the shared connection.
  ''' </summary>
  Public Sub Alterar(ByRef NCMCapitulo As NCMCapituloBO)
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Alterar")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      NCMCapitulo.DefinirBDados(_BDados)
      NCMCapitulo._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item in the list, with no FoiAtualizado filter, all in one new transaction. A
  ''' failure on any item rolls back the deletions already made.
  ''' </summary>
  Public Sub Excluir(ByRef NCMCapituloBO As List(Of NCMCapituloBO), Optional ByVal IcSincronizando As Boolean = False)
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Excluir")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      _BDados.FecharConexao()
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        _BDados.AbrirConexao()
        For Each NCMCapitulo In NCMCapituloBO
          NCMCapitulo.DefinirBDados(_BDados)
          NCMCapitulo._excluir()
        Next
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes a single BO inside its own new transaction, using the same close and reopen sequence
  ''' as the batch version.
  ''' </summary>
  Public Sub Excluir(ByRef NCMCapituloBO As NCMCapituloBO, Optional ByVal IcSincronizando As Boolean = False)
    Try
      _BDados.AbrirConexao()
      If Not (_acessoPermitido("Excluir")) Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      _BDados.FecharConexao()
      Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
        _BDados.AbrirConexao()
        NCMCapituloBO.DefinirBDados(_BDados)
        NCMCapituloBO._excluir()
        ts.Complete()
      End Using
    Catch ex As Exception
      Throw ex
    Finally
      _BDados.FecharConexao()
    End Try
  End Sub


  ''' <summary>
  ''' Checks permission by operation name. Each of the five names used here returns True, and any
  ''' other name throws instead of returning False. The methods above pass only "Consultar",
  ''' "Incluir", "Alterar" and "Excluir".
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim Resultado As Boolean = False
    ' Contexto._obterUsuario reads through BDados, which is why callers open the connection before
    ' asking for permission.
    Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    Select Case dsMetodo
      Case "Consultar"
        Resultado = True
      Case "Incluir"
        Resultado = True
      Case "Alterar"
        Resultado = True
      Case "Excluir"
        Resultado = True
      Case "Imprimir"
        Resultado = True
      Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return Resultado
  End Function

End Class
