' Wraps reads and writes of portal-client parameter records behind permission checks, using one
' BancoDeDados connection per instance. Reads get a data reader from a DAL built by FabricaDeDados
' and copy each row into a ParametroPortalClienteBO. Writes pass the BancoDeDados to each BO
' through DefinirBDados and let the BO persist itself. Each public method opens the connection,
' calls _acessoPermitido, does its work and closes the connection in Finally. The Friend
' underscore methods skip opening and closing, so a caller already holding the connection can
' reuse it. Saves and deletes run inside a new TransactionScope that is completed only after every
' write returns.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class ParametroPortalClienteBP

#Region "Construtores"

  ''' <summary>
  ''' Always throws, so no instance can exist without a system module and a user.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroPortalClienteBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
  ''' value not among the ten cases leaves _BDados as Nothing, and every later method then fails on
  ''' its first BDados call.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

    'Definindo o Banco de Dados
    Select Case NoModuloSistema
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Generico
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Generico, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Balanca
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Balanca, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Nfe
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Nfe, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Pdv
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Pdv, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.OrdemServico
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.OrdemServico, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.SAT
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAT, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Cte
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cte, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.Garantia
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.Garantia, String.Empty)
      Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VPNC
        _BDados = New BancoDeDados(Enumerador.ModuloSistema.VPNC, String.Empty)
    End Select

    ' The stored user is what _acessoPermitido passes to Contexto._obterUsuario on each permission
    ' check.
    _usuarioVO = UsuarioVO 'Definindo o usuário que está executando o processo

  End Sub

  ''' <summary>
  ''' Lets another class in the same assembly share its existing BancoDeDados, so this instance
  ''' works on that caller's connection instead of creating its own.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

    'Definindo o Banco de Dados
    Me._BDados = BDados

    _usuarioVO = UsuarioVO 'Definindo o usuário que está executando o processo

  End Sub

#End Region

#Region " Atributos "

  Private _BDados As BancoDeDados
  Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
#End Region

#Region "Propriedades"

  Public ReadOnly Property BDados As BancoDeDados
    Get
      Return _BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
    Get
      Return _usuarioVO
    End Get
  End Property

#End Region

#Region " Eventos "

  Public Event AndamentoParametroPortalCliente(ByVal DsAndamento As String)
#End Region

#Region " Metodos Públicos "

  ''' <summary>
  ''' Metodo responsável por retornar as PortalParametroPortalCliente que correspondam
  ''' aos parametros passados. caso não seja passado nenhum parametro, serão retornados
  ''' todas as ParametroPortalCliente existentes.
  ''' </summary>
  ''' <param name="CdPessoaUsuaria">Código do ParametroPortalCliente </param>
  ''' <param name="IdConexaoControlador">Id_ConexaoControlador</param>
  ''' <param name="NmApelidoPortalCliente">Nm_ApelidoPortalCliente</param>
  ''' <returns>Lista de PortalParametroPortalCliente</returns>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdConexaoControlador As Integer = 0, Optional ByVal NmApelidoPortalCliente As String = "") As List(Of ParametroPortalClienteBO)

    ' Initialised to Nothing so the Finally block can tell whether the DAL ever returned a reader.
    Dim ParametroPortalClienteDAL As IParametroPortalClienteDAL = FabricaDeDados.FabricarParametroPortalClienteDAL()
    Dim dr As Common.DbDataReader = Nothing
    Dim ListaParametroPortalClienteBO As New List(Of ParametroPortalClienteBO)

    Try
      ' The connection is opened before the permission check because _acessoPermitido reads the
      ' user through BDados.
      BDados.AbrirConexao()

      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = ParametroPortalClienteDAL._consultar(BDados, CdPessoaUsuaria, IdConexaoControlador, NmApelidoPortalCliente)

      ' Each row becomes a new BO bound to this BDados. No rows gives an empty list rather than
      ' Nothing.
      Do While dr.Read
        Dim ParametroPortalClienteBO As New ParametroPortalClienteBO(BDados)

        With ParametroPortalClienteBO

          ' Database nulls are mapped to defaults: 0 for the numeric columns and String.Empty for
          ' the nickname. A row with a null Cd_PessoaUsuaria therefore comes back with
          ' CdPessoaUsuaria = 0.
          If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not dr("Id_ConexaoControlador") Is DBNull.Value Then
            .IdConexaoControlador = dr("Id_ConexaoControlador")
          Else
            .IdConexaoControlador = 0
          End If

          If Not dr("Nm_ApelidoPortalCliente") Is DBNull.Value Then
            .NmApelidoPortalCliente = dr("Nm_ApelidoPortalCliente")
          Else
            .NmApelidoPortalCliente = String.Empty
          End If

          If Not dr("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dr("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If

        End With

        ListaParametroPortalClienteBO.Add(ParametroPortalClienteBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Runs on success and on error. The connection is closed here, and then the reader is closed
      ' if one was created.
      BDados.FecharConexao()
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return ListaParametroPortalClienteBO

  End Function

  ''' <summary>
  ''' Returns a single record by key, or Nothing when the DAL's reader yields no row.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroPortalClienteBO

    ' A zero key is rejected before any connection is opened. For example, Obter(0) throws at once
    ' and touches no database.
    If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ParametroPortalCliente, não foi informado o código para pesquisa")
    End If

    Dim ParametroPortalClienteDAL As IParametroPortalClienteDAL = FabricaDeDados.FabricarParametroPortalClienteDAL()
    Dim dr As Common.DbDataReader
    Dim ParametroPortalClienteBO As ParametroPortalClienteBO = Nothing

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = ParametroPortalClienteDAL._obter(BDados, CdPessoaUsuaria)

      ' Only the first row is read. Any further rows from the reader are ignored.
      If dr.Read Then
        ParametroPortalClienteBO = New ParametroPortalClienteBO(BDados)
        With ParametroPortalClienteBO

          If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not dr("Id_ConexaoControlador") Is DBNull.Value Then
            .IdConexaoControlador = dr("Id_ConexaoControlador")
          Else
            .IdConexaoControlador = 0
          End If

          If Not dr("Nm_ApelidoPortalCliente") Is DBNull.Value Then
            .NmApelidoPortalCliente = dr("Nm_ApelidoPortalCliente")
          Else
            .NmApelidoPortalCliente = String.Empty
          End If

          If Not dr("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dr("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If

        End With

      End If

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return ParametroPortalClienteBO

  End Function

  ''' <summary>
  ''' Same row mapping as Consultar, but it neither opens nor closes BDados. The caller must have
  ''' the connection open already, which fits the Friend constructor that shares a connection, and
  ''' stays responsible for closing it.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdConexaoControlador As Integer = 0, Optional ByVal NmApelidoPortalCliente As String = "") As List(Of ParametroPortalClienteBO)

    Dim ParametroPortalClienteDAL As IParametroPortalClienteDAL = FabricaDeDados.FabricarParametroPortalClienteDAL()
    Dim dr As Common.DbDataReader = Nothing
    Dim ListaParametroPortalClienteBO As New List(Of ParametroPortalClienteBO)

    Try

      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = ParametroPortalClienteDAL._consultar(BDados, CdPessoaUsuaria, IdConexaoControlador, NmApelidoPortalCliente)

      Do While dr.Read
        Dim ParametroPortalClienteBO As New ParametroPortalClienteBO(BDados)

        With ParametroPortalClienteBO

          If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not dr("Id_ConexaoControlador") Is DBNull.Value Then
            .IdConexaoControlador = dr("Id_ConexaoControlador")
          Else
            .IdConexaoControlador = 0
          End If

          If Not dr("Nm_ApelidoPortalCliente") Is DBNull.Value Then
            .NmApelidoPortalCliente = dr("Nm_ApelidoPortalCliente")
          Else
            .NmApelidoPortalCliente = String.Empty
          End If

          If Not dr("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dr("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If

        End With

        ListaParametroPortalClienteBO.Add(ParametroPortalClienteBO)

      Loop

    Catch ex As Exception
      Throw ex
    Finally
      ' Only the reader is closed here. The shared connection is left in whatever state the caller
      ' put it.
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return ListaParametroPortalClienteBO

  End Function

  ''' <summary>
  ''' Friend counterpart of Obter. It keeps the zero-key check and the single-row mapping, but
  ''' relies on the caller to have opened BDados.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroPortalClienteBO

    If CdPessoaUsuaria = 0 Then
      Throw New Exception("Erro na consulta da ParametroPortalCliente, não foi informado o código para pesquisa")
    End If

    Dim ParametroPortalClienteDAL As IParametroPortalClienteDAL = FabricaDeDados.FabricarParametroPortalClienteDAL()
    Dim dr As Common.DbDataReader
    Dim ParametroPortalClienteBO As ParametroPortalClienteBO = Nothing

    Try


      If _acessoPermitido("Consultar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      dr = ParametroPortalClienteDAL._obter(BDados, CdPessoaUsuaria)

      If dr.Read Then
        ParametroPortalClienteBO = New ParametroPortalClienteBO(BDados)
        With ParametroPortalClienteBO

          If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
            .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
          Else
            .CdPessoaUsuaria = 0
          End If

          If Not dr("Id_ConexaoControlador") Is DBNull.Value Then
            .IdConexaoControlador = dr("Id_ConexaoControlador")
          Else
            .IdConexaoControlador = 0
          End If

          If Not dr("Nm_ApelidoPortalCliente") Is DBNull.Value Then
            .NmApelidoPortalCliente = dr("Nm_ApelidoPortalCliente")
          Else
            .NmApelidoPortalCliente = String.Empty
          End If

          If Not dr("No_CheckSum") Is DBNull.Value Then
            .NoCheckSum = dr("No_CheckSum")
          Else
            .NoCheckSum = 0
          End If

        End With

      End If

    Catch ex As Exception
      Throw ex
    Finally
      If Not dr Is Nothing Then
        dr.Close()
      End If
    End Try

    Return ParametroPortalClienteBO

  End Function

  ''' <summary>
  ''' Saves a batch as one unit: the permission check runs on a short-lived connection, then all
  ''' writes run inside a fresh transaction scope.
  ''' </summary>
  Public Sub Salvar(ByRef ParametroPortalClienteBO As List(Of ParametroPortalClienteBO))

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      ' The connection is closed after the check and reopened inside the scope, so the writes run
      ' on a connection opened while the new transaction is ambient.
      BDados.FecharConexao()

      ' RequiresNew starts a transaction independent of any ambient one the caller may have. If an
      ' exception escapes before Complete, disposing the scope leaves it uncommitted.
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ' Items whose FoiAtualizado is False are skipped. An empty list still creates and
        ' completes an empty scope.
        For Each ParametroPortalCliente As ParametroPortalClienteBO In ParametroPortalClienteBO
          If ParametroPortalCliente.FoiAtualizado Then    'se nada foi alterado, para que salvar ?
            ' Rebinding each BO to this instance's BDados makes _Salvar write through the
            ' connection opened inside the scope, not one the BO may have carried from an earlier
            ' query.
            ParametroPortalCliente.DefinirBDados(BDados)
            ParametroPortalCliente._Salvar()
          End If
        Next

        escopo.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-record version of the batch Salvar, with the same close, scope and reopen order. Unlike
  ''' the batch version, it does not check FoiAtualizado before saving.
  ''' </summary>
  Public Sub Salvar(ByRef ParametroPortalClienteBO As ParametroPortalClienteBO)

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If

      BDados.FecharConexao()

      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ParametroPortalClienteBO.DefinirBDados(BDados)
        ParametroPortalClienteBO._Salvar()

        escopo.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Opens the connection only for the permission check. The returned BO is bound to BDados, which
  ''' Finally has closed by the time the caller receives it.
  ''' </summary>
  Public Function Novo() As ParametroPortalClienteBO
    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New ParametroPortalClienteBO(BDados)
    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Returns whatever Integer _incluir produces. No TransactionScope is used here, so the insert
  ''' relies solely on the BO and the open connection.
  ''' </summary>
  Public Function Incluir(ByRef ParametroPortalCliente As ParametroPortalClienteBO) As Integer

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Incluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If

      ParametroPortalCliente.DefinirBDados(BDados)

      Return ParametroPortalCliente._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Function

  ''' <summary>
  ''' Runs _alterar on the connection opened for the permission check, with no separate transaction
  ''' scope.
  ''' </summary>
  Public Sub Alterar(ByRef ParametroPortalCliente As ParametroPortalClienteBO)

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Alterar") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      ParametroPortalCliente.DefinirBDados(BDados)

      ParametroPortalCliente._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Deletes every item in the list inside one new transaction. Unlike Salvar, there is no per-item
  ''' filter, so each element gets _excluir.
  ''' </summary>
  Public Sub Excluir(ByRef ParametroPortalClienteBO As List(Of ParametroPortalClienteBO), Optional ByVal IcSincronizando As Boolean = False)

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      BDados.FecharConexao()

      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        For Each ParametroPortalCliente As ParametroPortalClienteBO In ParametroPortalClienteBO
          ParametroPortalCliente.DefinirBDados(BDados)
          ParametroPortalCliente._excluir()
        Next

        escopo.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-record delete with the same check, close, scope and reopen sequence as the batch
  ''' version.
  ''' </summary>
  Public Sub Excluir(ByRef ParametroPortalClienteBO As ParametroPortalClienteBO, Optional ByVal IcSincronizando As Boolean = False)

    Try
      BDados.AbrirConexao()

      If _acessoPermitido("Excluir") = False Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If

      BDados.FecharConexao()

      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)

        BDados.AbrirConexao()

        ParametroPortalClienteBO.DefinirBDados(BDados)
        ParametroPortalClienteBO._excluir()

        escopo.Complete()

      End Using

    Catch ex As Exception
      Throw ex
    Finally
      BDados.FecharConexao()
    End Try

  End Sub

#End Region
#Region "Validações de Acesso"

  ''' <summary>
  ''' Maps an operation name to a permission. The five names Consultar, Incluir, Alterar, Excluir
  ''' and Imprimir return True. Any other string, such as a misspelled name, throws
  ''' ErroGenericoException instead of returning False.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim IcAcessoPermitido As Boolean = False

    ' The user is loaded through BDados, which is why every caller must have the connection open
    ' before calling this method.
    Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

    Select Case dsMetodo

      Case "Consultar"
        IcAcessoPermitido = True 'Todos os perfis podem consultar

      Case "Incluir"
        IcAcessoPermitido = True

      Case "Alterar"
        IcAcessoPermitido = True

      Case "Excluir"
        IcAcessoPermitido = True

      Case "Imprimir"
        IcAcessoPermitido = True

      Case Else
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

    End Select

    Return IcAcessoPermitido

  End Function

#End Region

End Class
