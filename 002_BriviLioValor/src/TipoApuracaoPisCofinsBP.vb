' Gives user-checked read and write access to TipoApuracaoPisCofinsBO records over one shared
' BancoDeDados handle. Each public method opens the connection, passes the user and handle to
' _acessoPermitido, then either reads rows through the DAL from FabricaDeDados or binds the handle
' to a BO and lets the BO write itself. The Friend _consultar and _obter do not open or close the
' connection, so the caller must already hold it open. Saves and deletes close the connection
' after the permission check and open it again inside a RequiresNew TransactionScope, so all
' writes in one call commit or roll back together.
Imports BriviLio.Valor.Comum

Public Class TipoApuracaoPisCofinsBP
  ''' <summary>
  ''' Database handle used by every method here and handed to each BO this class creates, reads or
  ''' writes.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User whose permissions _acessoPermitido checks before any read or write.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

#Region "Construtores"
  'construtor default
  Public Sub New()
    ' Forces callers to choose a system module, since the database handle depends on it.
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoApuracaoPisCofinsBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Builds a BancoDeDados for the given module and keeps the user for permission checks.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                 ByRef UsuarioVO As Comum.UsuarioVO)

    ' Any module value not matched below leaves _BDados as Nothing, and later calls that use
    ' BDados would then fail.
    Select Case NoModuloSistema
      Case Comum.Enumerador.ModuloSistema.Faturamento
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento)
      Case Comum.Enumerador.ModuloSistema.NotaFiscal
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal)
      Case Comum.Enumerador.ModuloSistema.Farmacia
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Farmacia)
      Case Comum.Enumerador.ModuloSistema.Manutencao
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Manutencao)
      Case Comum.Enumerador.ModuloSistema.OrdemServico
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OrdemServico)
      Case Comum.Enumerador.ModuloSistema.NotaFiscal2
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscal2)
      Case Comum.Enumerador.ModuloSistema.PAFECF
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PAFECF)
      Case Comum.Enumerador.ModuloSistema.Controlador
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Controlador)
      Case Comum.Enumerador.ModuloSistema.Certificadora
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Certificadora)
      Case Comum.Enumerador.ModuloSistema.OrientadorInteligente
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.OrientadorInteligente)
      Case Comum.Enumerador.ModuloSistema.BuscadorDeDocumentos
        Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BuscadorDeDocumentos)
    End Select

    Me._usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Shares a BancoDeDados that the caller already owns, so this object works on the caller's
  ''' connection and not on a new one.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados,
                 ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
    Me._BDados = BDados
    Me._usuarioVO = UsuarioVO
  End Sub
#End Region

#Region "Propriedades"
  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Get
      Return Me._usuarioVO
    End Get
  End Property
#End Region

  Public Event AndamentoTipoApuracaoPisCofins(ByVal DsAndamento As String)

#Region "Metodos Privados"
  ''' <summary>
  ''' Maps an operation name to a permission result, but only after loading the user through
  ''' Contexto._obterUsuario with the current connection. That connection must therefore already be
  ''' open.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
    Dim AchouPermissao As Boolean = False
    Dim usuBO As UsuarioBO

    usuBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

    ' Each listed name returns True. The text must match exactly and is case-sensitive.
    Select Case dsMetodo
      Case "Consultar"
        AchouPermissao = True

      Case "Incluir"
        AchouPermissao = True

      Case "Alterar"
        AchouPermissao = True

      Case "Excluir"
        AchouPermissao = True

      Case "Impremir"
        AchouPermissao = True

      ' An unknown operation name throws instead of returning False. For example, "Imprimir" or
      ' "consultar" raises ErroGenericoException, and the caller's own "no permission" message is
      ' never reached.
      Case Else
        Throw New ErroGenericoException(
          String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

    End Select

    Return AchouPermissao
  End Function

#End Region

#Region "Metodos Publicos"
  ''' <summary>
  ''' Returns every row the DAL yields for the given code, or an empty list when it yields none.
  ''' When the argument is omitted, Nothing becomes 0 for an Integer, and the DAL receives 0.
  ''' </summary>
  Public Function Consultar(Optional NoOpcaoTributacaoReceitaFederal As Integer = Nothing) As List(Of TipoApuracaoPisCofinsBO)
    Dim DAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL
    Dim dbResults As Common.DbDataReader = Nothing
    Dim retorno As New List(Of TipoApuracaoPisCofinsBO)
    Try
      ' Opened before the permission check because _acessoPermitido needs a live connection to
      ' load the user.
      Me.BDados.AbrirConexao()


      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dbResults = DAL._consultar(Me.BDados, NoOpcaoTributacaoReceitaFederal)

      ' Null columns become defaults: the code becomes 0, the description an empty string, the
      ' sync flag False and the checksum 0. A row with no code is therefore indistinguishable from
      ' code 0.
      While dbResults.Read
        Dim TipoApuracaoPisCofins As New TipoApuracaoPisCofinsBO(Me.BDados) With
      {
        .NoOpcaoTributacaoReceitaFederal = If(dbResults("No_OpcaoTributacaoReceitaFederal") Is DBNull.Value, Nothing, dbResults("No_OpcaoTributacaoReceitaFederal")),
        .DsTipoApuracaoPisCofins = If(dbResults("Ds_TipoApuracaoPisCofins") Is DBNull.Value, String.Empty, dbResults("Ds_TipoApuracaoPisCofins")),
        .IcSincronizado = If(dbResults("Ic_Sincronizado") Is DBNull.Value, False, dbResults("Ic_Sincronizado")),
        .NoCheckSum = If(dbResults("No_CheckSum") Is DBNull.Value, 0, dbResults("No_CheckSum"))
      }

        retorno.Add(TipoApuracaoPisCofins)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on error, so the connection never stays open after this call.
      Me.BDados.FecharConexao()
      If dbResults IsNot Nothing Then dbResults.Close()
    End Try

    Return retorno
  End Function

  ''' <summary>
  ''' Returns the single record for a code, or Nothing when the DAL returns no row.
  ''' </summary>
  Public Function Obter(ByRef NoOpcaoTributacaoReceitaFederal As Integer) As TipoApuracaoPisCofinsBO
    ' For an Integer, Nothing equals 0, so passing 0 throws before the database is touched.
    If NoOpcaoTributacaoReceitaFederal = Nothing Then
      Throw New Exception("Erro na consulta da TipoApuracaoPisCofins, não foi informado o código para pesquisa")
    End If

    Dim DAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL
    Dim dbResults As Common.DbDataReader
    Dim retorno As TipoApuracaoPisCofinsBO = Nothing
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dbResults = DAL._obter(Me.BDados, NoOpcaoTributacaoReceitaFederal)

      ' Only the first row is read; any further rows are ignored.
      If dbResults.Read Then
        Dim TipoApuracaoPisCofins As New TipoApuracaoPisCofinsBO(Me.BDados) With
      {
        .NoOpcaoTributacaoReceitaFederal = If(dbResults("No_OpcaoTributacaoReceitaFederal") Is DBNull.Value, Nothing, dbResults("No_OpcaoTributacaoReceitaFederal")),
        .DsTipoApuracaoPisCofins = If(dbResults("Ds_TipoApuracaoPisCofins") Is DBNull.Value, String.Empty, dbResults("Ds_TipoApuracaoPisCofins")),
        .IcSincronizado = If(dbResults("Ic_Sincronizado") Is DBNull.Value, False, dbResults("Ic_Sincronizado")),
        .NoCheckSum = If(dbResults("No_CheckSum") Is DBNull.Value, 0, dbResults("No_CheckSum"))
      }

        retorno = TipoApuracaoPisCofins

      End If


    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
      If dbResults IsNot Nothing Then dbResults.Close()
    End Try

    Return retorno
  End Function

  'metdo para consultar em outros objetos
  Friend Function _consultar(Optional NoOpcaoTributacaoReceitaFederal As Integer = Nothing) As List(Of TipoApuracaoPisCofinsBO)
    Dim DAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL
    Dim dbResults As Common.DbDataReader = Nothing
    Dim retorno As New List(Of TipoApuracaoPisCofinsBO)
    Try
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      dbResults = DAL._consultar(Me.BDados, NoOpcaoTributacaoReceitaFederal)

      While dbResults.Read
        Dim TipoApuracaoPisCofins As New TipoApuracaoPisCofinsBO(Me.BDados) With
        {
          .NoOpcaoTributacaoReceitaFederal = If(dbResults("No_OpcaoTributacaoReceitaFederal") Is DBNull.Value, Nothing, dbResults("No_OpcaoTributacaoReceitaFederal")),
          .DsTipoApuracaoPisCofins = If(dbResults("Ds_TipoApuracaoPisCofins") Is DBNull.Value, String.Empty, dbResults("Ds_TipoApuracaoPisCofins")),
          .IcSincronizado = If(dbResults("Ic_Sincronizado") Is DBNull.Value, False, dbResults("Ic_Sincronizado")),
          .NoCheckSum = If(dbResults("No_CheckSum") Is DBNull.Value, 0, dbResults("No_CheckSum"))
        }
        retorno.Add(TipoApuracaoPisCofins)
      End While

    Catch ex As Exception
      Throw ex
    Finally
      If dbResults IsNot Nothing Then dbResults.Close()
    End Try

    Return retorno
  End Function

  'metdo para obter em outros objetos
  Friend Function _obter(ByRef NoOpcaoTributacaoReceitaFederal As Integer) As TipoApuracaoPisCofinsBO
    ' Rejects 0 just as Obter does.
    If NoOpcaoTributacaoReceitaFederal = Nothing Then
      Throw New Exception("Erro na consulta da TipoApuracaoPisCofins, não foi informado o código para pesquisa")
    End If

    Dim DAL = FabricaDeDados.FabricarTipoApuracaoPisCofinsDAL
    Dim dbResults As Common.DbDataReader
    Dim retorno As TipoApuracaoPisCofinsBO = Nothing
    Try
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      dbResults = DAL._obter(Me.BDados, NoOpcaoTributacaoReceitaFederal)

      ' Returns Nothing when no row matches. The caller's open connection is left untouched.
      If dbResults.Read Then
        Dim TipoApuracaoPisCofins = New TipoApuracaoPisCofinsBO(Me.BDados) With
        {
          .NoOpcaoTributacaoReceitaFederal = If(dbResults("No_OpcaoTributacaoReceitaFederal") Is DBNull.Value, Nothing, dbResults("No_OpcaoTributacaoReceitaFederal")),
          .DsTipoApuracaoPisCofins = If(dbResults("Ds_TipoApuracaoPisCofins") Is DBNull.Value, String.Empty, dbResults("Ds_TipoApuracaoPisCofins")),
          .IcSincronizado = If(dbResults("Ic_Sincronizado") Is DBNull.Value, False, dbResults("Ic_Sincronizado")),
          .NoCheckSum = If(dbResults("No_CheckSum") Is DBNull.Value, 0, dbResults("No_CheckSum"))
        }
        retorno = TipoApuracaoPisCofins
      End If
    Catch ex As Exception
      Throw ex
    Finally
      If dbResults IsNot Nothing Then dbResults.Close()
    End Try

    Return retorno
  End Function

  ''' <summary>
  ''' Saves only the items flagged FoiAtualizado, all inside one new transaction. An empty list, or
  ''' one with no changed items, completes the scope without writing anything.
  ''' </summary>
  Public Sub Salvar(ByRef TipoApuracaoPisCofinsBO As List(Of TipoApuracaoPisCofinsBO))
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      ' Closed here so the next open happens inside the TransactionScope and runs under its
      ' ambient transaction.
      Me.BDados.FecharConexao()

      Using Trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        For Each TipoApuracaoPisCofins As TipoApuracaoPisCofinsBO In TipoApuracaoPisCofinsBO
          ' Unchanged items are skipped and do not get this object's database handle.
          If TipoApuracaoPisCofins.FoiAtualizado Then
            ' Points the BO at this object's open connection before it writes itself.
            TipoApuracaoPisCofins.DefinirBDados(Me.BDados)
            TipoApuracaoPisCofins._salvar()
          End If
        Next

        ' If any _salvar throws, this line is skipped, and disposing the scope rolls back every
        ' item already saved in this call.
        Trans.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the list overload, this saves the record without checking FoiAtualizado.
  ''' </summary>
  Public Sub Salvar(ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO)
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      Me.BDados.FecharConexao()

      Using Trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        TipoApuracaoPisCofinsBO.DefinirBDados(Me.BDados)
        TipoApuracaoPisCofinsBO._salvar()

        Trans.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Requires the "Alterar" permission. Returns an unsaved BO bound to this handle, and the
  ''' connection closes in Finally after the return value is built.
  ''' </summary>
  Public Function Novo() As TipoApuracaoPisCofinsBO
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New TipoApuracaoPisCofinsBO(Me.BDados)

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Runs without a TransactionScope, on the connection opened here. Returns whatever the BO's
  ''' _incluir yields.
  ''' </summary>
  Public Function Incluir(ByRef TipoApuracaoPisCofins As TipoApuracaoPisCofinsBO) As Integer
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      TipoApuracaoPisCofins.DefinirBDados(Me.BDados)
      Return TipoApuracaoPisCofins._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Runs without a transaction. The BO writes its changes through this object's connection, which
  ''' closes when the call ends.
  ''' </summary>
  Public Sub Alterar(ByRef TipoApuracaoPisCofins As TipoApuracaoPisCofinsBO)
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      TipoApuracaoPisCofins.DefinirBDados(Me.BDados)
      TipoApuracaoPisCofins._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes every item in the list, changed or not, in one new transaction, so a failure on any
  ''' item rolls back the whole batch.
  ''' </summary>
  Public Sub Excluir(ByRef TipoApuracaoPisCofinsBO As List(Of TipoApuracaoPisCofinsBO), Optional IcSincronizando As Boolean = False)
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      Me.BDados.FecharConexao()

      Using Trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        For Each TipoApuracaoPisCofins As TipoApuracaoPisCofinsBO In TipoApuracaoPisCofinsBO
          TipoApuracaoPisCofins.DefinirBDados(Me.BDados)
          TipoApuracaoPisCofins._excluir()
        Next

        Trans.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Deletes one record inside its own new transaction, using the same close-and-reopen step as the
  ''' batch delete.
  ''' </summary>
  Public Sub Excluir(ByRef TipoApuracaoPisCofinsBO As TipoApuracaoPisCofinsBO, Optional IcSincronizando As Boolean = False)
    Try
      Me.BDados.AbrirConexao()

      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      Me.BDados.FecharConexao()

      Using Trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()

        TipoApuracaoPisCofinsBO.DefinirBDados(Me.BDados)
        TipoApuracaoPisCofinsBO._excluir()

        Trans.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub
#End Region

End Class
