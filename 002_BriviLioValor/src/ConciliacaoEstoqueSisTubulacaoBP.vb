' Reads, creates, saves and deletes ConciliacaoEstoqueSisTubulacaoBO records through a DAL
' obtained from FabricaDeDados and a BancoDeDados connection held by the instance. Public methods
' each open that connection, pass a named permission check, do their work and close the connection
' in Finally. The Friend _consultar and _obter do the same reads but neither open nor close the
' connection, so the caller must already have it open. Salvar and Excluir check permission on one
' opening, then reopen the connection inside a TransactionScope with RequiresNew and complete the
' scope only after every item has been written. Each reader row is copied field by field into a
' new BO bound to the same BancoDeDados.
Imports System.Transactions
Imports System.ServiceModel
Imports BriviLio.Valor.Comum
Imports BriviLio.Valor.Comum.Enumerador

Public Class ConciliacaoEstoqueSisTubulacaoBP

  ''' <summary>
  ''' Connection wrapper shared by every method here and handed to each BO through its constructor
  ''' or DefinirBDados.
  ''' </summary>
  Private _BDados As BancoDeDados
  ''' <summary>
  ''' Kept only to be passed to Contexto._obterUsuario during the permission check.
  ''' </summary>
  Private _usuarioVO As UsuarioVO

  ''' <summary>
  ''' Always throws, so an instance can only be built with a module and a user, or through the
  ''' Friend constructor.
  ''' </summary>
  Public Sub New()
    Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConciliacaoEstoqueSisTubulacaoBP sem informar o módulo do Sistema")
  End Sub

  ''' <summary>
  ''' Each listed ModuloSistema value creates a BancoDeDados for that same module, with the same
  ''' second argument in every case. A module value not listed in the Select leaves _BDados as
  ''' Nothing while still storing the user.
  ''' </summary>
  Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
    Select Case NoModuloSistema
      Case ModuloSistema.Comum
        Me._BDados = New BancoDeDados(ModuloSistema.Comum, "")
      Case ModuloSistema.Financeiro
        Me._BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
      Case ModuloSistema.Fiscal
        Me._BDados = New BancoDeDados(ModuloSistema.Fiscal, "")
      Case ModuloSistema.Faturamento
        Me._BDados = New BancoDeDados(ModuloSistema.Faturamento, "")
      Case ModuloSistema.Contabil
        Me._BDados = New BancoDeDados(ModuloSistema.Contabil, "")
      Case ModuloSistema.ERPCli
        Me._BDados = New BancoDeDados(ModuloSistema.ERPCli, "")
      Case ModuloSistema.ContabilCliente
        Me._BDados = New BancoDeDados(ModuloSistema.ContabilCliente, "")
      Case ModuloSistema.Sinc
        Me._BDados = New BancoDeDados(ModuloSistema.Sinc, "")
      Case ModuloSistema.Servico
        Me._BDados = New BancoDeDados(ModuloSistema.Servico, "")
      Case ModuloSistema.WEBAdm
        Me._BDados = New BancoDeDados(ModuloSistema.WEBAdm, "")
      Case ModuloSistema.WEBContador
        Me._BDados = New BancoDeDados(ModuloSistema.WEBContador, "")
    End Select
    Me._usuarioVO = UsuarioVO
  End Sub

  ''' <summary>
  ''' Lets code in the same assembly reuse an existing BancoDeDados instead of creating one. The
  ''' Friend _consultar and _obter rely on this, because they expect the connection to be opened by
  ''' their caller.
  ''' </summary>
  Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)


    Me._BDados = BDados
    Me._usuarioVO = UsuarioVO


  End Sub

  Public ReadOnly Property BDados() As BancoDeDados
    Get
      Return Me._BDados
    End Get
  End Property

  Public ReadOnly Property usuarioVO() As UsuarioVO
    Get
      Return Me._usuarioVO
    End Get
  End Property

  ''' <summary>
  ''' Returns one BO per row of the DAL's _consultar reader, or an empty list when the reader has no
  ''' rows. The defaults 0, 0 and Nothing are passed to the DAL unchanged; what they select is
  ''' decided there.
  ''' </summary>
  Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal DtConciliacao As DateTime = Nothing) As List(Of ConciliacaoEstoqueSisTubulacaoBO)

    Dim IConciliacaoEstoqueSisTubulacaoDAL As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL()
    Dim Rs As Common.DbDataReader = Nothing
    Dim ConciliacaoEstoqueSisTubulacao As List(Of ConciliacaoEstoqueSisTubulacaoBO) = New List(Of ConciliacaoEstoqueSisTubulacaoBO)

    Try

      ' The connection must be open before the permission check, because _acessoPermitido loads
      ' the user through BDados.
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      Rs = IConciliacaoEstoqueSisTubulacaoDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtConciliacao)
      While Rs.Read
        Dim ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO = New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)
        With ConciliacaoEstoqueSisTubulacaoBO
          ' A DBNull column becomes Nothing, the default of the property's type. The name falls
          ' back to String.Empty and the checksum to 0 rather than Nothing.
          If Rs("Cd_FuncionarioFez") IsNot DBNull.Value Then
            .CdFuncionarioFez = CType(Rs("Cd_FuncionarioFez"), Integer)
          Else
            .CdFuncionarioFez = Nothing
          End If
          If Rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = CType(Rs("Cd_PessoaUsuaria"), Integer)
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Rs("Cd_SisTubulacao") IsNot DBNull.Value Then
            .CdSisTubulacao = CType(Rs("Cd_SisTubulacao"), Byte)
          Else
            .CdSisTubulacao = Nothing
          End If
          If Rs("Dt_Conciliacao") IsNot DBNull.Value Then
            .DtConciliacao = CType(Rs("Dt_Conciliacao"), Date)
          Else
            .DtConciliacao = Nothing
          End If
          If Rs("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = CType(Rs("Ic_Sincronizado"), Boolean)
          Else
            .IcSincronizado = Nothing
          End If
          If Rs("Qt_Diferenca") IsNot DBNull.Value Then
            .QtDiferenca = CType(Rs("Qt_Diferenca"), Double)
          Else
            .QtDiferenca = Nothing
          End If
          If Rs("Nm_FuncionarioFez") IsNot DBNull.Value Then
            .NmFuncionarioFez = CType(Rs("Nm_FuncionarioFez"), String)
          Else
            .NmFuncionarioFez = String.Empty
          End If
          If Rs("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = CType(Rs("No_CheckSum"), Integer)
          Else
            .NoCheckSum = 0
          End If

        End With
        ConciliacaoEstoqueSisTubulacao.Add(ConciliacaoEstoqueSisTubulacaoBO)
      End While


    Catch ex As Exception

      Throw ex

    Finally
      Me.BDados.FecharConexao()
      If Rs IsNot Nothing Then
        Rs.Close()
      End If

    End Try


    Return ConciliacaoEstoqueSisTubulacao

  End Function

  ''' <summary>
  ''' Returns the first row of the DAL's _obter reader as a BO, or Nothing when no row comes back.
  ''' Any further rows are ignored.
  ''' </summary>
  Public Function Obter(ByRef CdPessoaUsuaria As Integer _
                        , ByRef CdSisTubulacao As Byte _
                        , ByRef DtConciliacao As DateTime) As ConciliacaoEstoqueSisTubulacaoBO

    ' Rejects a call only when all three keys are empty. For example, CdPessoaUsuaria = 5 with
    ' CdSisTubulacao = 0 and DtConciliacao = Nothing passes, while 0, 0 and Nothing throws before
    ' any connection is opened.
    If CdPessoaUsuaria = 0 And CdSisTubulacao = 0 And DtConciliacao = Nothing Then
      Throw New Exception("Erro na consulta da ConciliacaoEstoqueSisTubulacao, não foi informado o código para pesquisa")
    End If

    Dim IConciliacaoEstoqueSisTubulacaoDAL As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL()
    Dim Rs As Common.DbDataReader
    Dim ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO = Nothing

    Try

      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Rs = IConciliacaoEstoqueSisTubulacaoDAL._obter(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtConciliacao)
      If Rs.Read Then
        Dim ConciliacaoEstoqueSisTubulacaoBO As New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)
        With ConciliacaoEstoqueSisTubulacaoBO
          If Rs("Cd_FuncionarioFez") IsNot DBNull.Value Then
            .CdFuncionarioFez = CType(Rs("Cd_FuncionarioFez"), Integer)
          Else
            .CdFuncionarioFez = Nothing
          End If
          If Rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = CType(Rs("Cd_PessoaUsuaria"), Integer)
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Rs("Cd_SisTubulacao") IsNot DBNull.Value Then
            .CdSisTubulacao = CType(Rs("Cd_SisTubulacao"), Byte)
          Else
            .CdSisTubulacao = Nothing
          End If
          If Rs("Dt_Conciliacao") IsNot DBNull.Value Then
            .DtConciliacao = CType(Rs("Dt_Conciliacao"), Date)
          Else
            .DtConciliacao = Nothing
          End If
          If Rs("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = CType(Rs("Ic_Sincronizado"), Boolean)
          Else
            .IcSincronizado = Nothing
          End If
          If Rs("Qt_Diferenca") IsNot DBNull.Value Then
            .QtDiferenca = CType(Rs("Qt_Diferenca"), Double)
          Else
            .QtDiferenca = Nothing
          End If
          If Rs("Nm_FuncionarioFez") IsNot DBNull.Value Then
            .NmFuncionarioFez = CType(Rs("Nm_FuncionarioFez"), String)
          Else
            .NmFuncionarioFez = String.Empty
          End If
          If Rs("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = CType(Rs("No_CheckSum"), Integer)
          Else
            .NoCheckSum = 0
          End If

        End With
        ConciliacaoEstoqueSisTubulacao = ConciliacaoEstoqueSisTubulacaoBO
      End If

    Catch ex As Exception

      Throw ex

    Finally
      Me.BDados.FecharConexao()
      If Rs IsNot Nothing Then
        Rs.Close()
      End If
    End Try
    Return ConciliacaoEstoqueSisTubulacao

  End Function

  ''' <summary>
  ''' Same mapping as Consultar, but it neither opens nor closes BDados. It is meant to run on a
  ''' connection, and possibly a transaction, that the caller already holds. Only the reader is
  ''' closed in Finally.
  ''' </summary>
  Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSisTubulacao As Byte = 0, Optional ByVal DtConciliacao As DateTime = Nothing) As List(Of ConciliacaoEstoqueSisTubulacaoBO)

    Dim IConciliacaoEstoqueSisTubulacaoDAL As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL()
    Dim Rs As Common.DbDataReader = Nothing
    Dim ConciliacaoEstoqueSisTubulacao As List(Of ConciliacaoEstoqueSisTubulacaoBO) = New List(Of ConciliacaoEstoqueSisTubulacaoBO)

    Try

      ' _acessoPermitido loads the user through BDados, so the connection must already be open
      ' when this method is entered.
      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If

      Rs = IConciliacaoEstoqueSisTubulacaoDAL._consultar(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtConciliacao)
      While Rs.Read
        Dim ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO = New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)
        With ConciliacaoEstoqueSisTubulacaoBO
          If Rs("Cd_FuncionarioFez") IsNot DBNull.Value Then
            .CdFuncionarioFez = CType(Rs("Cd_FuncionarioFez"), Integer)
          Else
            .CdFuncionarioFez = Nothing
          End If
          If Rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = CType(Rs("Cd_PessoaUsuaria"), Integer)
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Rs("Cd_SisTubulacao") IsNot DBNull.Value Then
            .CdSisTubulacao = CType(Rs("Cd_SisTubulacao"), Byte)
          Else
            .CdSisTubulacao = Nothing
          End If
          If Rs("Dt_Conciliacao") IsNot DBNull.Value Then
            .DtConciliacao = CType(Rs("Dt_Conciliacao"), Date)
          Else
            .DtConciliacao = Nothing
          End If
          If Rs("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = CType(Rs("Ic_Sincronizado"), Boolean)
          Else
            .IcSincronizado = Nothing
          End If
          If Rs("Qt_Diferenca") IsNot DBNull.Value Then
            .QtDiferenca = CType(Rs("Qt_Diferenca"), Double)
          Else
            .QtDiferenca = Nothing
          End If
          If Rs("Nm_FuncionarioFez") IsNot DBNull.Value Then
            .NmFuncionarioFez = CType(Rs("Nm_FuncionarioFez"), String)
          Else
            .NmFuncionarioFez = String.Empty
          End If
          If Rs("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = CType(Rs("No_CheckSum"), Integer)
          Else
            .NoCheckSum = 0
          End If

        End With
        ConciliacaoEstoqueSisTubulacao.Add(ConciliacaoEstoqueSisTubulacaoBO)
      End While


    Catch ex As Exception

      Throw ex

    Finally
      If Rs IsNot Nothing Then
        Rs.Close()
      End If

    End Try


    Return ConciliacaoEstoqueSisTubulacao

  End Function

  ''' <summary>
  ''' Counterpart of Obter for callers that already hold the connection open. It applies the same
  ''' all-keys-empty check and returns Nothing when no row is found.
  ''' </summary>
  Friend Function _obter(ByRef CdPessoaUsuaria As Integer _
                         , ByRef CdSisTubulacao As Byte _
                         , ByRef DtConciliacao As DateTime) As ConciliacaoEstoqueSisTubulacaoBO

    If CdPessoaUsuaria = 0 And CdSisTubulacao = 0 And DtConciliacao = Nothing Then
      Throw New Exception("Erro na consulta da ConciliacaoEstoqueSisTubulacao, não foi informado o código para pesquisa")
    End If

    Dim IConciliacaoEstoqueSisTubulacaoDAL As IConciliacaoEstoqueSisTubulacaoDAL = FabricaDeDados.FabricarConciliacaoEstoqueSisTubulacaoDAL()
    Dim Rs As Common.DbDataReader
    Dim ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO = Nothing

    Try

      If Not Me._acessoPermitido("Consultar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para consultar")
      End If
      Rs = IConciliacaoEstoqueSisTubulacaoDAL._obter(Me.BDados, CdPessoaUsuaria, CdSisTubulacao, DtConciliacao)
      If Rs.Read Then
        Dim ConciliacaoEstoqueSisTubulacaoBO As New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)
        With ConciliacaoEstoqueSisTubulacaoBO
          If Rs("Cd_FuncionarioFez") IsNot DBNull.Value Then
            .CdFuncionarioFez = CType(Rs("Cd_FuncionarioFez"), Integer)
          Else
            .CdFuncionarioFez = Nothing
          End If
          If Rs("Cd_PessoaUsuaria") IsNot DBNull.Value Then
            .CdPessoaUsuaria = CType(Rs("Cd_PessoaUsuaria"), Integer)
          Else
            .CdPessoaUsuaria = Nothing
          End If
          If Rs("Cd_SisTubulacao") IsNot DBNull.Value Then
            .CdSisTubulacao = CType(Rs("Cd_SisTubulacao"), Byte)
          Else
            .CdSisTubulacao = Nothing
          End If
          If Rs("Dt_Conciliacao") IsNot DBNull.Value Then
            .DtConciliacao = CType(Rs("Dt_Conciliacao"), Date)
          Else
            .DtConciliacao = Nothing
          End If
          If Rs("Ic_Sincronizado") IsNot DBNull.Value Then
            .IcSincronizado = CType(Rs("Ic_Sincronizado"), Boolean)
          Else
            .IcSincronizado = Nothing
          End If
          If Rs("Qt_Diferenca") IsNot DBNull.Value Then
            .QtDiferenca = CType(Rs("Qt_Diferenca"), Double)
          Else
            .QtDiferenca = Nothing
          End If
          If Rs("Nm_FuncionarioFez") IsNot DBNull.Value Then
            .NmFuncionarioFez = CType(Rs("Nm_FuncionarioFez"), String)
          Else
            .NmFuncionarioFez = String.Empty
          End If
          If Rs("No_CheckSum") IsNot DBNull.Value Then
            .NoCheckSum = CType(Rs("No_CheckSum"), Integer)
          Else
            .NoCheckSum = 0
          End If

        End With
        ConciliacaoEstoqueSisTubulacao = ConciliacaoEstoqueSisTubulacaoBO
      End If

    Catch ex As Exception

      Throw ex

    Finally
      If Rs IsNot Nothing Then
        Rs.Close()
      End If
    End Try
    Return ConciliacaoEstoqueSisTubulacao

  End Function

  Public Event AndamentoConciliacaoEstoqueSisTubulacao(ByVal DsAndamento As String)

  ''' <summary>
  ''' Saves a batch as one unit: only items whose FoiAtualizado() returns True are written, and an
  ''' empty list completes the scope without any writes.
  ''' </summary>
  Public Sub Salvar(ByRef ConciliacaoEstoqueSisTubulacaoBO As List(Of ConciliacaoEstoqueSisTubulacaoBO))

    Try
      Me.BDados.AbrirConexao()
      ' The permission check runs on its own opening of the connection, which is closed before the
      ' TransactionScope begins. This keeps the check outside the transaction.
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()

      ' RequiresNew starts a fresh transaction even if the caller is already inside one. The
      ' connection is reopened only inside the scope, so the writes happen within the scope's
      ' ambient transaction.
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        For Each Item As ConciliacaoEstoqueSisTubulacaoBO In ConciliacaoEstoqueSisTubulacaoBO
          If Item.FoiAtualizado() Then
            ' Each item is bound to this instance's BancoDeDados before _salvar, so it writes
            ' through the connection opened inside the scope.
            Item.DefinirBDados(Me.BDados)
            Item._salvar()
          End If
        Next
        ' Reached only if every _salvar succeeded. If any item throws, the scope is disposed
        ' without Complete and the transaction is not committed.
        escopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item form of Salvar. It writes the record inside its own RequiresNew scope regardless
  ''' of FoiAtualizado().
  ''' </summary>
  Public Sub Salvar(ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO)

    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para salvar")
      End If
      Me.BDados.FecharConexao()

      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        ConciliacaoEstoqueSisTubulacaoBO.DefinirBDados(Me.BDados)
        ConciliacaoEstoqueSisTubulacaoBO._salvar()
        escopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Checks the "Incluir" permission and returns an unsaved BO bound to BDados. The Finally block
  ''' still runs after the Return, so the connection is already closed when the caller receives the
  ''' BO.
  ''' </summary>
  Public Function Novo() As ConciliacaoEstoqueSisTubulacaoBO
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If

      Return New ConciliacaoEstoqueSisTubulacaoBO(Me.BDados)

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try
  End Function

  ''' <summary>
  ''' Returns the Integer produced by the BO's _incluir. Unlike Salvar and Excluir, no
  ''' TransactionScope is created here; the insert runs on the connection opened for the permission
  ''' check.
  ''' </summary>
  Public Function Incluir(ByRef ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO) As Integer
    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Incluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
      End If
      ConciliacaoEstoqueSisTubulacao.DefinirBDados(Me.BDados)
      Return ConciliacaoEstoqueSisTubulacao._incluir()

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Function

  ''' <summary>
  ''' Updates one record on the connection opened for the permission check, without starting a
  ''' TransactionScope.
  ''' </summary>
  Public Sub Alterar(ByRef ConciliacaoEstoqueSisTubulacao As ConciliacaoEstoqueSisTubulacaoBO)

    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Alterar") Then
        Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
      End If
      ConciliacaoEstoqueSisTubulacao.DefinirBDados(Me.BDados)
      ConciliacaoEstoqueSisTubulacao._alterar()

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Deletes every item in the list, with no FoiAtualizado() filter, inside one RequiresNew
  ''' transaction. If a deletion throws, the scope is left without Complete and none of the list's
  ''' deletions are committed.
  ''' </summary>
  Public Sub Excluir(ByRef ConciliacaoEstoqueSisTubulacaoBO As List(Of ConciliacaoEstoqueSisTubulacaoBO), Optional ByVal IcSincronizando As Boolean = False)

    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()

      ' As in Salvar, the connection closed after the permission check is reopened here, inside
      ' the new scope.
      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        For Each Item As ConciliacaoEstoqueSisTubulacaoBO In ConciliacaoEstoqueSisTubulacaoBO
          Item.DefinirBDados(Me.BDados)
          Item._excluir()
        Next
        escopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Single-item form of Excluir. It runs the same check, scope and reopen sequence for one record.
  ''' </summary>
  Public Sub Excluir(ByRef ConciliacaoEstoqueSisTubulacaoBO As ConciliacaoEstoqueSisTubulacaoBO, Optional ByVal IcSincronizando As Boolean = False)

    Try
      Me.BDados.AbrirConexao()
      If Not Me._acessoPermitido("Excluir") Then
        Throw New ErroGenericoException("Usuário não tem permissão para excluir")
      End If
      Me.BDados.FecharConexao()

      Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
        Me.BDados.AbrirConexao()
        ConciliacaoEstoqueSisTubulacaoBO.DefinirBDados(Me.BDados)
        ConciliacaoEstoqueSisTubulacaoBO._excluir()
        escopo.Complete()
      End Using

    Catch ex As Exception
      Throw ex
    Finally
      Me.BDados.FecharConexao()
    End Try

  End Sub

  ''' <summary>
  ''' Fetches the user from Contexto using usuarioVO and BDados, then switches on the operation
  ''' name. "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" return True; any other name
  ''' throws ErroGenericoException instead of returning False. The names are matched exactly, so a
  ''' caller passing "Imprimir" would land in Case Else.
  ''' </summary>
  Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

    Dim ret As Boolean = False

    ' Every public caller opens BDados before reaching this line.
    Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

    Select Case dsMetodo

      Case "Consultar"

        ret = True

      Case "Incluir"

        ret = True

      Case "Alterar"

        ret = True

      Case "Excluir"

        ret = True

      Case "Impremir"

        ret = True

      Case Else

        ' The message joins the method name and the support hint into one format argument. For
        ' example, "Listar" produces "...modulo  : Listar procure o suporte técnico".
        Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

    End Select

    Return ret

  End Function
End Class
