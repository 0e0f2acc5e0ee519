' Wraps a data-access object for ModoAutorizacaoRecebimento records: it turns the data readers it
' returns into ModoAutorizacaoRecebimentoBO objects, and it sends saves, inserts, updates and
' deletes back through each BO. One BancoDeDados is held for the instance's life and handed to
' every BO the instance builds or persists; it comes either from the system module or from the
' caller. The public methods open that connection, run the permission check, do their work and
' close the connection in Finally. The Friend _consultar and _obter never open or close it, so the
' caller must already have it open. Both Salvar overloads and both Excluir overloads run their
' writes in a new TransactionScope, while Incluir and Alterar run on the plain connection.
Imports System.Collections.Generic
Imports System.Data.Common
Imports BriviLio.Valor.Comum


Public Class ModoAutorizacaoRecebimentoBP

  ''' <summary>
  ''' Connection wrapper shared by every method and by every BO created or persisted here; it stays
  ''' Nothing if the module constructor receives a module outside its Select Case list.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' User data read through the usuarioVO property and passed to Contexto._obterUsuario on every
  ''' permission check; it is stored exactly as given.
  ''' </summary>
  Private _usuarioVO As Comum.UsuarioVO

  ''' <summary>
  ''' Always throws, so an instance can only come from a constructor that fixes either the module or
  ''' the database object.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ModoAutorizacaoRecebimentoBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Constutor para criar as instâncias do objeto BP
  ''' </summary>
  ''' <param name="NoModuloSistema">Parâmetro com o nome do Módulo do Sistema atual</param>
  ''' <param name="UsuarioVO">Parâmetro com dados do usuário pode ser nulo que o construtor
  ''' carrega um usuário padrão</param>
  ''' <remarks>Construtor para criar as instâncias do objeto BP</remarks>
  Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                 ByRef UsuarioVO As Comum.UsuarioVO)

    ' Each listed module maps to a BancoDeDados for that same module with an empty second
    ' argument; a module not listed leaves _BDados as Nothing, and every later BDados.AbrirConexao
    ' call would then throw a NullReferenceException.
    Select Case NoModuloSistema
      Case Comum.Enumerador.ModuloSistema.Fiscal
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
      Case Comum.Enumerador.ModuloSistema.Financeiro
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
      Case Comum.Enumerador.ModuloSistema.Contabil
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Contabil, "")
      Case Comum.Enumerador.ModuloSistema.Dados
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Dados, "")
      Case Comum.Enumerador.ModuloSistema.BackOffice
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BackOffice, "")
      Case Comum.Enumerador.ModuloSistema.TO
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.TO, "")
      Case Comum.Enumerador.ModuloSistema.AdminDocumentos
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AdminDocumentos, "")
      Case Comum.Enumerador.ModuloSistema.CTe
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
      Case Comum.Enumerador.ModuloSistema.MDFe
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")
      Case Comum.Enumerador.ModuloSistema.NFe
        _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
    End Select

    _usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Construtor com o Banco de Dados para ser usado na sessão
  ''' </summary>
  ''' <param name="BDados">Parâmetro com o Banco de Dados a ser usado na sessão</param>
  ''' <param name="UsuarioVO">Parâmetro com dados do usuário pode ser nulo que o construtor
  ''' carrega um usuário padrão</param>
  ''' <remarks>Construtor com o Banco de Dados para ser usado na sessão</remarks>
  Friend Sub New(ByRef BDados As BancoDeDados,
                 ByRef UsuarioVO As Comum.UsuarioVO)

    ' Keeps the caller's BancoDeDados object itself, so this instance opens, closes and transacts
    ' on the same object the caller uses; this is what lets _consultar and _obter run on a
    ' connection the caller already opened.
    _BDados = BDados
    _usuarioVO = UsuarioVO
  End Sub

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
    Get
      Return Me._usuarioVO
    End Get
  End Property

  ''' <summary>
  ''' Consulta os objetos do tipo  ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="CdModoAutorizacaoRecebimento">ID  do modo de autorização </param>
  ''' <returns>Retorna uma Lista de objetos do tipo  ModoAutorizacaoRecebimento</returns>
  ''' <remarks>Consulta os objetos do tipo  ModoAutorizacaoRecebimento</remarks>
  Public Function Consultar(Optional ByVal CdModoAutorizacaoRecebimento As Int32 = Nothing) As List(Of ModoAutorizacaoRecebimentoBO)

    ' The default CdModoAutorizacaoRecebimento of Nothing is 0 for Int32, and the value reaches
    ' the DAL unchanged, so what 0 selects is decided by the DAL's _consultar.
    Dim Dados As IModoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL
    Dim drConsulta As DbDataReader = Nothing
    Dim Lista As List(Of ModoAutorizacaoRecebimentoBO) = New List(Of ModoAutorizacaoRecebimentoBO)

    Try

      ' The connection is opened before the permission check because _acessoPermitido looks the
      ' user up through the same BDados.
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      drConsulta = Dados._consultar(Me.BDados, CdModoAutorizacaoRecebimento)

      ' Each row becomes one BO bound to the same BDados; a reader with no rows yields an empty
      ' list, never Nothing.
      Do While drConsulta.Read()

        Dim oMODOAUT As ModoAutorizacaoRecebimentoBO = New Valor.ModoAutorizacaoRecebimentoBO(Me.BDados)
        With oMODOAUT

          ' NULL columns become 0, "" or False instead of failing the cast; e.g. a row with
          ' Cd_ModoAutorizacaoRecebimento 7, Ds_CaminhoResposta NULL, Ic_Sincronizado 1 and
          ' No_CheckSum 42 gives CdModoAutorizacaoRecebimento 7, DsCaminhoResposta "",
          ' IcSincronizado True (CBool of a non-zero number) and NoCheckSum 42.
          .CdModoAutorizacaoRecebimento = If(drConsulta("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value, 0, CInt(drConsulta("Cd_ModoAutorizacaoRecebimento")))
          .DsCaminhoRequisicao = If(drConsulta("Ds_CaminhoRequisicao") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoRequisicao")))
          .DsCaminhoResposta = If(drConsulta("Ds_CaminhoResposta") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoResposta")))
          .DsModoAutorizacaoRecebimento = If(drConsulta("Ds_ModoAutorizacaoRecebimento") Is DBNull.Value, "", CStr(drConsulta("Ds_ModoAutorizacaoRecebimento")))
          .IcSincronizado = If(drConsulta("Ic_Sincronizado") Is DBNull.Value, False, CBool(drConsulta("Ic_Sincronizado")))
          .NoCheckSum = If(drConsulta("No_CheckSum") Is DBNull.Value, 0, CInt(drConsulta("No_CheckSum")))

        End With
        Lista.Add(oMODOAUT)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on error, so the connection and the reader are both released even when
      ' the permission check, the query or a cast throws.
      Me.BDados.FecharConexao()
      If Not drConsulta Is Nothing Then
        drConsulta.Close()
      End If
    End Try

    Return Lista

  End Function

  ''' <summary>
  ''' Obtem dados do EF_ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="CdModoAutorizacaoRecebimento">ID  da ModoAutorizacaoRecebimento </param>
  ''' <returns>Retorna objeto do tipo ModoAutorizacaoRecebimento</returns>
  ''' <remarks>Obtem dados do EF_ModoAutorizacaoRecebimento</remarks>
  Public Function Obter(ByRef CdModoAutorizacaoRecebimento As Int32) As ModoAutorizacaoRecebimentoBO

    ' Zero is rejected before any connection is opened, so the default Int32 value never reaches
    ' the DAL's _obter from this method.
    If CdModoAutorizacaoRecebimento = 0 Then
      Throw New Exception("Erro na consulta da ModoAutorizacaoRecebimento, não foi informado o código para pesquisa")
    End If

    Dim Dados As IModoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL
    Dim drConsulta As DbDataReader
    Dim oMODO As ModoAutorizacaoRecebimentoBO = Nothing

    Try

      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      drConsulta = Dados._obter(Me.BDados, CdModoAutorizacaoRecebimento)

      ' Only the first row is read; when there is none, oMODO stays Nothing and the caller
      ' receives Nothing instead of an exception.
      If drConsulta.Read() Then


        Dim ModoAutorizacaoRecebimento As New ModoAutorizacaoRecebimentoBO(Me.BDados)

        With ModoAutorizacaoRecebimento

          ' Uses the same NULL-to-default mapping as Consultar, so both lookups build identical
          ' BOs from identical rows.
          .CdModoAutorizacaoRecebimento = If(drConsulta("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value, 0, CInt(drConsulta("Cd_ModoAutorizacaoRecebimento")))
          .DsCaminhoRequisicao = If(drConsulta("Ds_CaminhoRequisicao") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoRequisicao")))
          .DsCaminhoResposta = If(drConsulta("Ds_CaminhoResposta") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoResposta")))
          .DsModoAutorizacaoRecebimento = If(drConsulta("Ds_ModoAutorizacaoRecebimento") Is DBNull.Value, "", CStr(drConsulta("Ds_ModoAutorizacaoRecebimento")))
          .IcSincronizado = If(drConsulta("Ic_Sincronizado") Is DBNull.Value, False, CBool(drConsulta("Ic_Sincronizado")))
          .NoCheckSum = If(drConsulta("No_CheckSum") Is DBNull.Value, 0, CInt(drConsulta("No_CheckSum")))

        End With

        oMODO = ModoAutorizacaoRecebimento

      End If

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
      If Not drConsulta Is Nothing Then
        drConsulta.Close()
      End If
    End Try

    Return oMODO

  End Function

  ''' <summary>
  ''' Consulta os ModoAutorizacaoRecebimentos
  ''' </summary>
  ''' <param name="CdModoAutorizacaoRecebimento">ID  do modo de autorização </param>
  ''' <returns>Retorna uma Lista de objetos do tipo  ModoAutorizacaoRecebimento</returns>
  ''' <remarks>Consulta os objetos do tipo  ModoAutorizacaoRecebimento</remarks>
  Friend Function _consultar(Optional ByVal CdModoAutorizacaoRecebimento As Int32 = Nothing) As List(Of ModoAutorizacaoRecebimentoBO)

    ' Unlike Consultar, this method never opens or closes BDados: the caller must have opened it,
    ' and it stays open afterwards so further work can continue on the same connection, for
    ' example inside a transaction the caller holds.
    Dim Dados As IModoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL
    Dim drConsulta As DbDataReader = Nothing
    Dim Lista As List(Of ModoAutorizacaoRecebimentoBO) = New List(Of ModoAutorizacaoRecebimentoBO)

    Try

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      drConsulta = Dados._consultar(Me.BDados, CdModoAutorizacaoRecebimento)

      Do While drConsulta.Read()

        Dim oMODOAUT As ModoAutorizacaoRecebimentoBO = New Valor.ModoAutorizacaoRecebimentoBO(Me.BDados)
        With oMODOAUT

          .CdModoAutorizacaoRecebimento = If(drConsulta("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value, 0, CInt(drConsulta("Cd_ModoAutorizacaoRecebimento")))
          .DsCaminhoRequisicao = If(drConsulta("Ds_CaminhoRequisicao") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoRequisicao")))
          .DsCaminhoResposta = If(drConsulta("Ds_CaminhoResposta") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoResposta")))
          .DsModoAutorizacaoRecebimento = If(drConsulta("Ds_ModoAutorizacaoRecebimento") Is DBNull.Value, "", CStr(drConsulta("Ds_ModoAutorizacaoRecebimento")))
          .IcSincronizado = If(drConsulta("Ic_Sincronizado") Is DBNull.Value, False, CBool(drConsulta("Ic_Sincronizado")))
          .NoCheckSum = If(drConsulta("No_CheckSum") Is DBNull.Value, 0, CInt(drConsulta("No_CheckSum")))

        End With
        Lista.Add(oMODOAUT)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here, because the connection belongs to the caller.
      If Not drConsulta Is Nothing Then
        drConsulta.Close()
      End If
    End Try

    Return Lista

  End Function


  ''' <summary>
  ''' Obtem dados do EF_ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="CdModoAutorizacaoRecebimento">ID  da ModoAutorizacaoRecebimento </param>
  ''' <returns>Retorna objeto do tipo ModoAutorizacaoRecebimento</returns>
  ''' <remarks>Obtem dados do EF_ModoAutorizacaoRecebimento</remarks>
  Friend Function _obter(ByRef CdModoAutorizacaoRecebimento As Int32) As ModoAutorizacaoRecebimentoBO

    ' Same zero check as Obter, raised before the permission check runs.
    If CdModoAutorizacaoRecebimento = 0 Then
      Throw New Exception("Erro na consulta da ModoAutorizacaoRecebimento, não foi informado o código para pesquisa")
    End If

    Dim Dados As IModoAutorizacaoRecebimentoDAL = FabricaDeDados.FabricarModoAutorizacaoRecebimentoDAL
    Dim drConsulta As DbDataReader
    Dim oMODO As ModoAutorizacaoRecebimentoBO = Nothing

    Try

      If Not _acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      ' Runs on the caller's already open connection; if no row comes back, the method returns
      ' Nothing.
      drConsulta = Dados._obter(Me.BDados, CdModoAutorizacaoRecebimento)

      If drConsulta.Read() Then


        Dim ModoAutorizacaoRecebimento As New ModoAutorizacaoRecebimentoBO(Me.BDados)

        With ModoAutorizacaoRecebimento

          .CdModoAutorizacaoRecebimento = If(drConsulta("Cd_ModoAutorizacaoRecebimento") Is DBNull.Value, 0, CInt(drConsulta("Cd_ModoAutorizacaoRecebimento")))
          .DsCaminhoRequisicao = If(drConsulta("Ds_CaminhoRequisicao") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoRequisicao")))
          .DsCaminhoResposta = If(drConsulta("Ds_CaminhoResposta") Is DBNull.Value, "", CStr(drConsulta("Ds_CaminhoResposta")))
          .DsModoAutorizacaoRecebimento = If(drConsulta("Ds_ModoAutorizacaoRecebimento") Is DBNull.Value, "", CStr(drConsulta("Ds_ModoAutorizacaoRecebimento")))
          .IcSincronizado = If(drConsulta("Ic_Sincronizado") Is DBNull.Value, False, CBool(drConsulta("Ic_Sincronizado")))
          .NoCheckSum = If(drConsulta("No_CheckSum") Is DBNull.Value, 0, CInt(drConsulta("No_CheckSum")))

        End With

        oMODO = ModoAutorizacaoRecebimento

      End If

    Catch ex As Exception
      Throw ex
    Finally
      If Not drConsulta Is Nothing Then
        drConsulta.Close()
      End If
    End Try

    Return oMODO

  End Function

  ''' <summary>
  ''' Salva uma Lista de objetos do tipo  ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimentoBO">Objeto a ser gravado</param>
  ''' <remarks>Salva uma Lista de objetos do tipo  ModoAutorizacaoRecebimento</remarks>
  Public Sub Salvar(ByRef ModoAutorizacaoRecebimentoBO As List(Of ModoAutorizacaoRecebimentoBO))


    Try
      ' The connection is opened only for the permission check and is closed again before the
      ' scope begins.
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()

      ' RequiresNew starts a transaction of its own even when the caller is already inside one, so
      ' this batch commits or rolls back independently.
      Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

        ' Opening the connection inside the scope lets it enlist in the new ambient transaction.
        Me.BDados.AbrirConexao()

        For Each Item As ModoAutorizacaoRecebimentoBO In ModoAutorizacaoRecebimentoBO
          ' Items whose FoiAtualizado is False are skipped; an empty list, or one with no changed
          ' items, still completes the scope without writing anything.
          If Item.FoiAtualizado Then

            ' Each item is pointed at this instance's BDados before saving, so all writes share
            ' the connection opened inside the scope.
            Item.DefinirBDados(Me.BDados)
            Item._salvar()

          End If
        Next
        ' Reached only if every _salvar call returned; if any of them throws, the scope is
        ' disposed without Complete and the items already saved are rolled back.
        scope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Salva uma ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimentoBO">Objeto a ser gravado</param>
  ''' <remarks>Salva uma ModoAutorizacaoRecebimento</remarks>
  Public Sub Salvar(ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO)


    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()

      Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

        Me.BDados.AbrirConexao()

        ' The object is saved whatever its FoiAtualizado value, unlike in the list overload.
        ModoAutorizacaoRecebimentoBO.DefinirBDados(Me.BDados)
        ModoAutorizacaoRecebimentoBO._salvar()

        scope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Retorna um novo objeto do tipo ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <returns>Retorna um novo objeto do tipo  ModoAutorizacaoRecebimento</returns>
  ''' <remarks>Retorna um novo objeto do tipo ModoAutorizacaoRecebimento</remarks>
  Public Function Novo() As ModoAutorizacaoRecebimentoBO

    Try
      ' The connection is opened only so the Alterar permission can be checked; Finally closes it
      ' after the Return value is built, so the new BO holds a BDados that is closed when the
      ' caller receives it.
      Me.BDados.AbrirConexao()

      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New ModoAutorizacaoRecebimentoBO(Me.BDados)

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Function

  ''' <summary>
  ''' Incluir o objeto  ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimento">objeto do tipo  ModoAutorizacaoRecebimento</param>
  ''' <remarks>Incluir o objeto  ModoAutorizacaoRecebimento</remarks>
  Public Function Incluir(ByRef ModoAutorizacaoRecebimento As ModoAutorizacaoRecebimentoBO) As Int32
    Try
      ' No TransactionScope is used here: the insert runs on the plain connection, and the Int32
      ' result of _incluir is passed back unchanged.
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ModoAutorizacaoRecebimento.DefinirBDados(Me.BDados)
      Return ModoAutorizacaoRecebimento._incluir
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Alterar o objeto  ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimento">objeto do tipo  ModoAutorizacaoRecebimento</param>
  ''' <remarks>Alterar o objeto  ModoAutorizacaoRecebimento</remarks>
  Public Sub Alterar(ByRef ModoAutorizacaoRecebimento As ModoAutorizacaoRecebimentoBO)
    Try
      Me.BDados.AbrirConexao()
      ' Checks the Alterar permission; as in Incluir, the update runs without a TransactionScope.
      If Not _acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ModoAutorizacaoRecebimento.DefinirBDados(Me.BDados)
      ModoAutorizacaoRecebimento._alterar()
    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Sub

  ''' <summary>
  ''' Exclui uma Lista de ModoAutorizacaoRecebimentos
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimentoBO">Objeto a ser excluido</param>
  ''' <remarks>Exclui uma Lista de ModoAutorizacaoRecebimentos</remarks>
  Public Sub Excluir(ByRef ModoAutorizacaoRecebimentoBO As List(Of ModoAutorizacaoRecebimentoBO), Optional ByVal IcSincronizando As Boolean = False)

    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()

      ' Deletes every item in the list, whatever its FoiAtualizado value, inside one new
      ' transaction, so a single failing _excluir rolls back the others.
      Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

        Me.BDados.AbrirConexao()

        For Each Item As ModoAutorizacaoRecebimentoBO In ModoAutorizacaoRecebimentoBO
          Item.DefinirBDados(Me.BDados)
          Item._excluir()
        Next

        scope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs whether or not the scope completed, closing the connection that was opened inside it.
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Exclui um ModoAutorizacaoRecebimento
  ''' </summary>
  ''' <param name="ModoAutorizacaoRecebimentoBO">Objeto a ser excluido</param>
  ''' <remarks>Exclui um ModoAutorizacaoRecebimento</remarks>
  Public Sub Excluir(ByRef ModoAutorizacaoRecebimentoBO As ModoAutorizacaoRecebimentoBO, Optional IcSincronizando As Boolean = False)

    Try
      Me.BDados.AbrirConexao()
      If Not _acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()

      ' A single delete still gets its own RequiresNew transaction, so it commits or rolls back
      ' independently of any transaction the caller holds.
      Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

        Me.BDados.AbrirConexao()

        ModoAutorizacaoRecebimentoBO.DefinirBDados(Me.BDados)
        ModoAutorizacaoRecebimentoBO._excluir()

        scope.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub


  ''' <summary>
  ''' Verifica se usuário tem permissão para executar o método
  ''' </summary>
  ''' <param name="dsMetodo">Nome do método</param>
  ''' <remarks>Verifica se usuário tem permissão para executar o método</remarks>
  Private Function _acessoPermitido(dsMetodo As String) As Boolean

    Dim Retorno As Boolean = False
    ' The user lookup runs before the method name is examined, so it happens on every call,
    ' including calls whose name ends in an exception.
    Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)

    ' Consultar, Incluir, Alterar, Excluir and Imprimir each return True; any other name throws
    ' ErroGenericoException instead of returning False.
    Select Case dsMetodo

      Case "Consultar"
        Retorno = True

      Case "Incluir"
        Retorno = True

      Case "Alterar"
        Retorno = True

      Case "Excluir"
        Retorno = True

      Case "Imprimir"
        Retorno = True

      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
    End Select

    Return Retorno

  End Function

  Public Event AndamentoModoAutorizacaoRecebimento(ByVal DsAndamento As String)

End Class
