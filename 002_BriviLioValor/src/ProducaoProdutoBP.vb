' Coordinates ProducaoProduto reads and writes between callers, the IProducaoProdutoDAL that
' FabricaDeDados builds, and ProducaoProdutoBO objects. Each public operation opens the
' BancoDeDados connection and passes an action name to _acessoPermitido. It then either maps DAL
' reader rows into BOs, or binds the given BOs to this instance's BancoDeDados with DefinirBDados
' and calls their own persistence method. Salvar and Excluir close the connection after the
' permission check and reopen it inside a RequiresNew TransactionScope, so a batch commits as one;
' Incluir and Alterar run without a scope. The Friend _consultar and _obter never open or close
' the connection themselves.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>Classe de Processos de ProducaoProduto. Permite fazer tratamentos e chamadas de BOs ( Business Objects ) de ProducaoProduto </summary>
Public Class ProducaoProdutoBP
    ''' <summary>
    ''' Connection wrapper shared by every query, every permission lookup and each BO this class
    ''' creates or binds; only the constructors assign it, so it is never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    ''' <summary> Evento que fornece o andamento do processo </summary>
    ''' <param name="DsAndamento">descrição do andamento</param>    
    Public Event AndamentoProducaoProduto(DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module value or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProducaoProdutoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, passing an empty second argument; a module
    ''' value outside the nine listed cases matches no branch and leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ValorAccess : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAccess, "")
            Case Enumerador.ModuloSistema.ValorAppCaixa : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAppCaixa, "")
            Case Enumerador.ModuloSistema.ValorCIAP : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorCIAP, "")
            Case Enumerador.ModuloSistema.ValorDBNavigator : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorDBNavigator, "")
            Case Enumerador.ModuloSistema.ValorFacil : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFacil, "")
            Case Enumerador.ModuloSistema.ValorFiscal : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFiscal, "")
            Case Enumerador.ModuloSistema.ValorMobile : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorMobile, "")
            Case Enumerador.ModuloSistema.ValorNut : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorNut, "")
            Case Enumerador.ModuloSistema.ValorSintegra : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorSintegra, "")
        End Select
        ' The user is stored whichever module branch ran, including when none matched.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this instance works on the same
    ''' connection object, which suits _consultar and _obter since they neither open nor close it.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    'Gets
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

    ''' <summary>Consulta generica de uma ProducaoProduto</summary>
    Public Function Consultar(Optional CdCaixa As Int32 = 0,Optional CdFuncionario As Int32 = 0,Optional CdPessoaUsuaria As Int32 = 0,Optional CdProducaoProduto As Int32 = 0,Optional IcSincronizado As Int32 = 0) As List(Of ProducaoProdutoBO)
        ' A new DAL is fabricated on each call; nothing is cached between calls.
        Dim ProducaoProdutoDAL As IProducaoProdutoDAL = FabricaDeDados.FabricarProducaoProdutoDAL()
        ' Starts as Nothing so the Finally block can test it when the permission check throws
        ' before any reader exists.
        Dim dr As DbDataReader = Nothing
        Dim oProducaoProdutoBO As ProducaoProdutoBO
        Dim ProducaoProdutoBOCol As New List(Of ProducaoProdutoBO)

        Try
            ' Opened before the permission check since _acessoPermitido passes this same
            ' BancoDeDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' All five filters reach the DAL unchanged; any the caller omits arrives as 0.
            dr = ProducaoProdutoDAL._consultar(Me.BDados,CdCaixa ,CdFuncionario ,CdPessoaUsuaria ,CdProducaoProduto ,IcSincronizado)
            ' One ProducaoProdutoBO per row; when no row comes back the result is an empty list,
            ' not Nothing.
            While dr.Read
                ' Each BO receives this instance's BancoDeDados when it is constructed.
                oProducaoProdutoBO = New ProducaoProdutoBO(BDados)
                With oProducaoProdutoBO
                    ' Every column follows the same rule: a DBNull value becomes Nothing on the
                    ' BO, which for a value-typed property means that type's default, so a null
                    ' Cd_Caixa leaves CdCaixa at 0 if CdCaixa is an Int32.
                    If dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = dr("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_ProducaoProduto") IsNot DBNull.Value Then
                        .CdProducaoProduto = dr("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = Nothing
                    End If
                    If dr("Dt_ProducaoProduto") IsNot DBNull.Value Then
                        .DtProducaoProduto = dr("Dt_ProducaoProduto")
                    Else
                        .DtProducaoProduto = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    ' Nm_Pessoa is the one column mapped to String.Empty rather than Nothing, so a
                    ' null name reaches callers as an empty string.
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ProducaoProdutoBOCol.Add(oProducaoProdutoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a failed permission check; the
            ' connection is closed first and the reader second.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' Returned only after Finally has closed both connection and reader, so callers receive
        ' fully built BOs rather than a live reader.
        Return ProducaoProdutoBOCol
    End Function

    ''' <summary>Consulta de uma ProducaoProduto por Id</summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32,ByRef CdProducaoProduto As Int32) As ProducaoProdutoBO
        ' Nothing compared with an Int32 is 0, so this throws only when both keys are 0; Obter(5,
        ' 0) or Obter(0, 7) passes straight to the DAL.
        If CdPessoaUsuaria = Nothing And	CdProducaoProduto = Nothing Then
            Throw New Exception("Erro na consulta da ProducaoProduto, não foi informado o código para pesquisa")
        End If

        Dim ProducaoProdutoDAL As IProducaoProdutoDAL = FabricaDeDados.FabricarProducaoProdutoDAL()
        Dim dr As DbDataReader
        ' Remains Nothing when the DAL returns no row, so callers get Nothing rather than an
        ' exception for a missing record.
        Dim oProducaoProdutoBO As ProducaoProdutoBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = ProducaoProdutoDAL._obter(Me.BDados,CdPessoaUsuaria ,CdProducaoProduto )

            ' Only the first row is read; any further rows from the DAL are ignored.
            If dr.Read Then
                oProducaoProdutoBO = New ProducaoProdutoBO(BDados)
                With oProducaoProdutoBO
                    ' Same null mapping as in Consultar: DBNull becomes Nothing, except Nm_Pessoa,
                    ' which becomes String.Empty.
                    If dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = dr("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_ProducaoProduto") IsNot DBNull.Value Then
                        .CdProducaoProduto = dr("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = Nothing
                    End If
                    If dr("Dt_ProducaoProduto") IsNot DBNull.Value Then
                        .DtProducaoProduto = dr("Dt_ProducaoProduto")
                    Else
                        .DtProducaoProduto = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection also when the key check passed but the permission check threw.
            Me.BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return oProducaoProdutoBO
    End Function

    ''' <summary>Consulta generica de uma ProducaoProduto</summary>
    ''' <param name="CdCaixa">CdCaixa</param>
    ''' <param name="CdFuncionario">CdFuncionario</param>
    ''' <param name="CdPessoaUsuaria">CdPessoaUsuaria</param>
    ''' <param name="CdProducaoProduto">CdProducaoProduto</param>
    ''' <param name="IcSincronizado">IcSincronizado</param>
    Friend Function _consultar(Optional CdCaixa As Int32 = 0,Optional CdFuncionario As Int32 = 0,Optional CdPessoaUsuaria As Int32 = 0,Optional CdProducaoProduto As Int32 = 0,Optional IcSincronizado As Int32 = 0) As List(Of ProducaoProdutoBO)
        ' Mirrors Consultar without AbrirConexao or FecharConexao, so the DAL query runs on
        ' whatever connection state the caller left in BDados.
        Dim ProducaoProdutoDAL As IProducaoProdutoDAL = FabricaDeDados.FabricarProducaoProdutoDAL()
        Dim dr As DbDataReader = Nothing
        Dim oProducaoProdutoBO As ProducaoProdutoBO
        Dim ProducaoProdutoBOCol As New List(Of ProducaoProdutoBO)
        Try
            ' The permission check still runs and still goes through Contexto._obterUsuario with
            ' BDados, so it too depends on the caller's connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = ProducaoProdutoDAL._consultar(Me.BDados,CdCaixa ,CdFuncionario ,CdPessoaUsuaria ,CdProducaoProduto ,IcSincronizado)
            While dr.Read
                oProducaoProdutoBO = New ProducaoProdutoBO(BDados)
                With oProducaoProdutoBO
                    If dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = dr("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_ProducaoProduto") IsNot DBNull.Value Then
                        .CdProducaoProduto = dr("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = Nothing
                    End If
                    If dr("Dt_ProducaoProduto") IsNot DBNull.Value Then
                        .DtProducaoProduto = dr("Dt_ProducaoProduto")
                    Else
                        .DtProducaoProduto = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
                ProducaoProdutoBOCol.Add(oProducaoProdutoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released; the connection is left as the caller set it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        ' An empty list when no row matches.
        Return ProducaoProdutoBOCol
    End Function

    ''' <summary>Consulta de uma ProducaoProduto por Id</summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32,ByRef CdProducaoProduto As Int32) As ProducaoProdutoBO
        ' Same key rule as Obter: both keys 0 throws, either one non-zero continues.
        If CdPessoaUsuaria = Nothing And	CdProducaoProduto = Nothing Then
            Throw New Exception("Erro na consulta da ProducaoProduto, não foi informado o código para pesquisa")
        End If

        Dim ProducaoProdutoDAL As IProducaoProdutoDAL = FabricaDeDados.FabricarProducaoProdutoDAL()
        Dim dr As DbDataReader
        Dim oProducaoProdutoBO As ProducaoProdutoBO = Nothing

        Try
            ' No connection is opened here; the check and the query use the caller's BancoDeDados
            ' as it stands.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dr = ProducaoProdutoDAL._obter(Me.BDados,CdPessoaUsuaria ,CdProducaoProduto )

            ' First row only; Nothing is returned when the reader has no rows.
            If dr.Read Then
                oProducaoProdutoBO = New ProducaoProdutoBO(BDados)
                With oProducaoProdutoBO
                    If dr("Cd_Caixa") IsNot DBNull.Value Then
                        .CdCaixa = dr("Cd_Caixa")
                    Else
                        .CdCaixa = Nothing
                    End If
                    If dr("Cd_Funcionario") IsNot DBNull.Value Then
                        .CdFuncionario = dr("Cd_Funcionario")
                    Else
                        .CdFuncionario = Nothing
                    End If
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If dr("Cd_ProducaoProduto") IsNot DBNull.Value Then
                        .CdProducaoProduto = dr("Cd_ProducaoProduto")
                    Else
                        .CdProducaoProduto = Nothing
                    End If
                    If dr("Dt_ProducaoProduto") IsNot DBNull.Value Then
                        .DtProducaoProduto = dr("Dt_ProducaoProduto")
                    Else
                        .DtProducaoProduto = Nothing
                    End If
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If dr("Nm_Pessoa") IsNot DBNull.Value Then
                        .NmPessoa = dr("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If dr("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection stays as the caller set it; only the reader is closed.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return oProducaoProdutoBO
    End Function

    ''' <summary>Executa operações persistentes no banco de dados </summary>
    Public Sub Salvar(ByRef ProducaoProdutoBO As List(Of ProducaoProdutoBO))
        ' The permission check runs on an ordinary connection that is closed again before the
        ' TransactionScope starts, so the writes happen on a connection opened inside the scope.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew always starts a fresh transaction even when the caller already has an
            ' ambient one, so this batch commits or rolls back independently of it.
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ' Only BOs whose FoiAtualizado is True are saved; in a list of three where only
                ' the second is flagged, exactly one _salvar call runs, and an empty list
                ' completes the scope with no writes.
                For Each oProducaoProdutoBO As ProducaoProdutoBO In ProducaoProdutoBO
                    If oProducaoProdutoBO.FoiAtualizado Then
                        ' Rebinding makes each BO write through this instance's BancoDeDados, the
                        ' one opened inside the scope, whatever instance it was created with.
                        oProducaoProdutoBO.DefinirBDados(Me.BDados)
                        oProducaoProdutoBO._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned; an exception skips Complete, and
                ' disposing the scope at End Using then rolls back every save already made in the
                ' loop.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the scope completed, rolled back or was never entered
            ' because the permission check failed.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>Executa operações persistentes no banco de dados </summary>
    Public Sub Salvar(ByRef ProducaoProdutoBO As ProducaoProdutoBO)
        ' Same sequence as the list overload but for one BO and with no FoiAtualizado check, so
        ' the BO is saved unconditionally.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ProducaoProdutoBO.DefinirBDados(Me.BDados)
                ProducaoProdutoBO._salvar()

                ' Skipped if _salvar throws, in which case disposing the scope rolls the write
                ' back.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Function Novo() As ProducaoProdutoBO
        ' Creating a blank BO is gated by the Alterar permission, not Incluir; the connection is
        ' opened only for that check.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The return value is held while Finally runs, so the connection is closed before the
            ' caller receives the new BO, which carries this instance's BancoDeDados.
            Return New ProducaoProdutoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Function Incluir(ByRef ProducaoProduto As ProducaoProdutoBO) As Int32
        ' Runs without a TransactionScope, unlike Salvar and Excluir, so _incluir executes on the
        ' plain connection opened here.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ProducaoProduto.DefinirBDados(Me.BDados)
            ' Assigning to the function name sets the result; the Int32 from _incluir is what the
            ' caller gets, and Finally still closes the connection afterwards.
            Incluir = ProducaoProduto._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    Public Sub Alterar(ByRef ProducaoProduto As ProducaoProdutoBO)
        ' Same shape as Incluir: Alterar permission, rebind to this BancoDeDados, then _alterar
        ' with no TransactionScope around it.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProducaoProduto.DefinirBDados(Me.BDados)
            ProducaoProduto._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


   Public Sub Excluir(ByRef ProducaoProdutoBO As List(Of ProducaoProdutoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Unlike the list form of Salvar, every BO in the list is deleted with no FoiAtualizado
        ' filter, all inside one RequiresNew scope, so a failing _excluir rolls back the deletions
        ' already made in the loop.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            ' The connection was closed just above and is reopened inside the scope so the deletes
            ' run on a connection opened within it.
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each oProducaoProdutoBO As ProducaoProdutoBO In ProducaoProdutoBO
                    oProducaoProdutoBO.DefinirBDados(Me.BDados)
                    oProducaoProdutoBO._excluir()
                Next
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


   Public Sub Excluir(ByRef ProducaoProdutoBO As ProducaoProdutoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item form: the same permission check, close, scope and reopen sequence as the
        ' list form, around one _excluir.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using escopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ProducaoProdutoBO.DefinirBDados(Me.BDados)
                ProducaoProdutoBO._excluir()

                ' Without this call, disposing the scope at End Using rolls the delete back.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Maps an action name to a permission: the five listed names all yield True and any other name
    ''' throws ErroGenericoException, so with the current cases the function never returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim PermiteAcesso = False

        ' The user is loaded through Contexto._obterUsuario with this instance's BancoDeDados
        ' before the name is examined, so this lookup happens on every check, even for a name that
        ' then throws.
        Dim oUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                PermiteAcesso = True
            Case "Incluir"
                PermiteAcesso = True
            Case "Alterar"
                PermiteAcesso = True
            Case "Excluir"
                PermiteAcesso = True
            Case "Imprimir"
                PermiteAcesso = True
            Case Else
                ' Any name not listed above ends here and throws, rather than returning False to
                ' the caller's own permission message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return PermiteAcesso
    End Function

End Class
