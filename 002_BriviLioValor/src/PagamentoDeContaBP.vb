' Business layer for payment-of-account records. It checks each operation through
' _acessoPermitido, sends reads to the IPagamentoDeContaDAL built by FabricaDeDados, and hands
' writes to the PagamentoDeContaBO objects themselves. Every public method opens the shared
' BancoDeDados held in _BDados and closes it in a Finally block. The Friend _consultar and _obter
' variants neither open nor close it, so they depend on a connection their caller already has
' open. Salvar and Excluir run their writes inside a new TransactionScope, while Incluir and
' Alterar write without one.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Imports System.Data.Common

Public Class PagamentoDeContaBP

    ''' <summary>
    ''' Connection wrapper shared with every PagamentoDeContaBO this class loads, creates, saves or
    ''' deletes. Only the constructors assign it, so all methods of one instance work through the
    ''' same BancoDeDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check made by _acessoPermitido.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#Region " Construtores "
    ''' <summary>
    ''' Always throws, so an instance can only be built with a system module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoDeContaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module creates a BancoDeDados for that same module with an empty second
    ''' argument. A ModuloSistema value not listed here matches no case and leaves _BDados as
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.AdHoc
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.AdHoc, "")
            Case Enumerador.ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.PontoDeVenda
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Enumerador.ModuloSistema.Servicos
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Servicos, "")
            Case Enumerador.ModuloSistema.Vendas
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas, "")
            Case Enumerador.ModuloSistema.CRM
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.CRM, "")
            Case Enumerador.ModuloSistema.GestaoDocumental
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.GestaoDocumental, "")
            Case Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
            Case Enumerador.ModuloSistema.ContratoDeVenda
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ContratoDeVenda, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this object shares that
    ''' wrapper's connection state with the caller.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region " Metodos "

    ''' <summary>
    ''' The optional filters default to Nothing, which for an Integer is 0, so an omitted filter
    ''' reaches dao._consultar as 0. The connection is opened first, then the "Consultar" check
    ''' runs, then the reader is drained into the list.
    ''' </summary>
    Public Function Consultar(Optional CdFuncionario As Integer = Nothing,
                              Optional CdPagamento As Integer = Nothing,
                              Optional CdPessoaUsuaria As Integer = Nothing,
                              Optional NoContasAPagar As Integer = Nothing) As List(Of PagamentoDeContaBO)

        Dim dao As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL
        Dim Leitor As DbDataReader = Nothing
        Dim lista As New List(Of PagamentoDeContaBO)

        Try

            Me.BDados.AbrirConexao()
            ' The check runs after the connection is opened, and _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Leitor = dao._consultar(Me.BDados, CdFuncionario, CdPagamento, CdPessoaUsuaria, NoContasAPagar)

            While Leitor.Read()  'Enquanto tem registro no Datareader

                ' Each row gets its own BO bound to BDados, so a later Salvar or Excluir on it can
                ' reuse the same connection wrapper.
                Dim PagamentoDeContaBO As New PagamentoDeContaBO(Me.BDados)

                With PagamentoDeContaBO

                    ' A DBNull column assigns Nothing. Any other value is converted with CType to
                    ' Integer, or to Boolean for Ic_Sincronizado, and a value that cannot convert
                    ' throws and aborts the whole read.
                    If Not (Leitor.Item("Cd_Funcionario") Is DBNull.Value) Then .CdFuncionario = CType(Leitor.Item("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not (Leitor.Item("Cd_Pagamento") Is DBNull.Value) Then .CdPagamento = CType(Leitor.Item("Cd_Pagamento"), Integer) Else .CdPagamento = Nothing
                    If Not (Leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(Leitor.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not (Leitor.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(Leitor.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not (Leitor.Item("No_ContasAPagar") Is DBNull.Value) Then .NoContasAPagar = CType(Leitor.Item("No_ContasAPagar"), Integer) Else .NoContasAPagar = Nothing
                    If Not (Leitor.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(Leitor.Item("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

                lista.Add(PagamentoDeContaBO)

            End While

        Catch Ex As Exception

            Throw Ex

        Finally
            ' This runs whether the loop finished or threw. Leitor is still Nothing if the failure
            ' happened before dao._consultar returned, which is why it is checked before Close.
            BDados.FecharConexao()
            If (Not Leitor Is Nothing) Then Leitor.Close()
        End Try

        ' An empty list comes back when the query yields no rows.
        Return lista

    End Function


    ''' <summary>
    ''' Reads at most one record. Unlike Consultar it takes no CdFuncionario and refuses a call in
    ''' which no key is given.
    ''' </summary>
    Public Function Obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As PagamentoDeContaBO

        ' Comparing an Integer with Nothing compares it with 0. Obter(0, 0, 0) therefore throws
        ' before any connection is opened, while Obter(12, 0, 0) goes on to the DAL.
        If CdPagamento = Nothing _
        And CdPessoaUsuaria = Nothing _
        And NoContasAPagar = Nothing Then
            Throw New Exception("Erro na consulta da PagamentoDeConta, não foi informado o código para pesquisa")
        End If

        Dim dao As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL
        Dim Leitor As DbDataReader = Nothing
        Dim PagamentoDeContaBO As PagamentoDeContaBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Leitor = dao._obter(Me.BDados, CdPagamento, CdPessoaUsuaria, NoContasAPagar)

            ' Only the first row is mapped and any further rows are ignored. With no row at all,
            ' the method returns Nothing rather than throwing.
            If Leitor.Read() Then

                PagamentoDeContaBO = New PagamentoDeContaBO(Me.BDados)

                With PagamentoDeContaBO

                    If Not (Leitor.Item("Cd_Funcionario") Is DBNull.Value) Then .CdFuncionario = CType(Leitor.Item("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not (Leitor.Item("Cd_Pagamento") Is DBNull.Value) Then .CdPagamento = CType(Leitor.Item("Cd_Pagamento"), Integer) Else .CdPagamento = Nothing
                    If Not (Leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(Leitor.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not (Leitor.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(Leitor.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not (Leitor.Item("No_ContasAPagar") Is DBNull.Value) Then .NoContasAPagar = CType(Leitor.Item("No_ContasAPagar"), Integer) Else .NoContasAPagar = Nothing
                    If Not (Leitor.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(Leitor.Item("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With
            End If


        Catch Ex As Exception
            Throw Ex
        Finally
            BDados.FecharConexao()
            If (Not Leitor Is Nothing) Then Leitor.Close()
        End Try

        Return PagamentoDeContaBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it has no CdFuncionario parameter and passes 0 in that
    ''' position to dao._consultar. It never opens or closes BDados, so the caller must already hold
    ''' an open connection, for example inside its own transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdPagamento As Integer = Nothing,
                              Optional CdPessoaUsuaria As Integer = Nothing,
                              Optional NoContasAPagar As Integer = Nothing) As List(Of PagamentoDeContaBO)

        Dim dao As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL
        Dim Leitor As DbDataReader = Nothing
        Dim lista As New List(Of PagamentoDeContaBO)

        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Leitor = dao._consultar(Me.BDados, 0, CdPagamento, CdPessoaUsuaria, NoContasAPagar)

            While Leitor.Read()  'Enquanto tem registro no Datareader

                Dim PagamentoDeContaBO As New PagamentoDeContaBO(Me.BDados)

                With PagamentoDeContaBO

                    If Not (Leitor.Item("Cd_Funcionario") Is DBNull.Value) Then .CdFuncionario = CType(Leitor.Item("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not (Leitor.Item("Cd_Pagamento") Is DBNull.Value) Then .CdPagamento = CType(Leitor.Item("Cd_Pagamento"), Integer) Else .CdPagamento = Nothing
                    If Not (Leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(Leitor.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not (Leitor.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(Leitor.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not (Leitor.Item("No_ContasAPagar") Is DBNull.Value) Then .NoContasAPagar = CType(Leitor.Item("No_ContasAPagar"), Integer) Else .NoContasAPagar = Nothing
                    If Not (Leitor.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(Leitor.Item("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With

                lista.Add(PagamentoDeContaBO)

            End While

        Catch Ex As Exception

            Throw Ex

        Finally

            ' Only the reader is closed here. The connection stays as the caller left it.
            If (Not Leitor Is Nothing) Then Leitor.Close()

        End Try

        Return lista

    End Function


    ''' <summary>
    ''' Same guard as Obter: all three keys equal to 0 throws. Like _consultar, it leaves opening
    ''' and closing the connection to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoContasAPagar As Integer) As PagamentoDeContaBO

        If CdPagamento = Nothing _
        And CdPessoaUsuaria = Nothing _
        And NoContasAPagar = Nothing Then
            Throw New Exception("Erro na consulta da PagamentoDeConta, não foi informado o código para pesquisa")
        End If

        Dim dao As IPagamentoDeContaDAL = FabricaDeDados.FabricarPagamentoDeContaDAL
        Dim Leitor As DbDataReader = Nothing
        Dim PagamentoDeContaBO As PagamentoDeContaBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            Leitor = dao._obter(Me.BDados, CdPagamento, CdPessoaUsuaria, NoContasAPagar)

            If Leitor.Read() Then

                PagamentoDeContaBO = New PagamentoDeContaBO(Me.BDados)

                With PagamentoDeContaBO

                    If Not (Leitor.Item("Cd_Funcionario") Is DBNull.Value) Then .CdFuncionario = CType(Leitor.Item("Cd_Funcionario"), Integer) Else .CdFuncionario = Nothing
                    If Not (Leitor.Item("Cd_Pagamento") Is DBNull.Value) Then .CdPagamento = CType(Leitor.Item("Cd_Pagamento"), Integer) Else .CdPagamento = Nothing
                    If Not (Leitor.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then .CdPessoaUsuaria = CType(Leitor.Item("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If Not (Leitor.Item("Ic_Sincronizado") Is DBNull.Value) Then .IcSincronizado = CType(Leitor.Item("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If Not (Leitor.Item("No_ContasAPagar") Is DBNull.Value) Then .NoContasAPagar = CType(Leitor.Item("No_ContasAPagar"), Integer) Else .NoContasAPagar = Nothing
                    If Not (Leitor.Item("No_CheckSum") Is DBNull.Value) Then .NoCheckSum = CType(Leitor.Item("No_CheckSum"), Integer) Else .NoCheckSum = Nothing

                End With
            End If

        Catch Ex As Exception
            Throw Ex
        Finally
            If (Not Leitor Is Nothing) Then Leitor.Close()
        End Try

        Return PagamentoDeContaBO

    End Function


    ''' <summary>
    ''' Saves a batch as one unit. The permission check uses a short-lived connection, then the
    ''' writes run inside a fresh transaction.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoDeContaBO As List(Of PagamentoDeContaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection is closed after the check so that the next AbrirConexao happens
            ' inside the TransactionScope, where a provider that supports ambient transactions can
            ' enlist it.
            Me.BDados.FecharConexao()

            ' RequiresNew always starts a separate transaction, independent of any ambient
            ' transaction the caller may already have.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Objeto As PagamentoDeContaBO In PagamentoDeContaBO
                    ' Only objects whose FoiAtualizado is true are written. A list in which
                    ' nothing changed completes an empty transaction.
                    If Objeto.FoiAtualizado Then
                        ' Binding each object to this BDados before _salvar makes the write go
                        ' through the connection opened inside the scope.
                        Objeto.DefinirBDados(Me.BDados)
                        Objeto._salvar()
                    End If
                Next

                ' Reached only if every _salvar returned. An exception leaves the Using block
                ' without Complete, and disposing the scope then rolls back every save made in
                ' this call.
                ts.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form with the same sequence: a permission check on its own connection, then
    ''' one _salvar inside a new transaction that commits only if it returns.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoDeContaBO As PagamentoDeContaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoDeContaBO.DefinirBDados(Me.BDados)
                PagamentoDeContaBO._salvar()
                ts.Complete()
            End Using
        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Delegate Sub AndamentoPagamentoDeContaEventHandler(ByVal DsAndamento As String)

    Public Event AndamentoPagamentoDeConta As AndamentoPagamentoDeContaEventHandler

    ''' <summary>
    ''' Returns a fresh BO bound to BDados after the "Alterar" check. The Finally still runs after
    ''' the Return, so the connection is already closed when the caller receives the object.
    ''' </summary>
    Public Function Novo() As PagamentoDeContaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Dim PagamentoDeContaBO As New PagamentoDeContaBO(Me.BDados)
            Return PagamentoDeContaBO
        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _incluir on the caller's object without a TransactionScope and returns whatever integer
    ''' _incluir produces. The connection is closed in Finally once that value has been computed.
    ''' </summary>
    Public Function Incluir(ByRef PagamentoDeConta As PagamentoDeContaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            PagamentoDeConta.DefinirBDados(Me.BDados)
            Return PagamentoDeConta._incluir()
        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, this writes without a TransactionScope, so _alterar runs directly on the
    ''' connection opened here.
    ''' </summary>
    Public Sub Alterar(ByRef PagamentoDeConta As PagamentoDeContaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            PagamentoDeConta.DefinirBDados(Me.BDados)
            PagamentoDeConta._alterar()
        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter. If any _excluir throws,
    ''' Complete is skipped and the deletes already made in this call are rolled back together.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoDeContaBO As List(Of PagamentoDeContaBO), Optional IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Objeto As PagamentoDeContaBO In PagamentoDeContaBO
                    Objeto.DefinirBDados(Me.BDados)
                    Objeto._excluir()
                Next

                ts.Complete()
            End Using

        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the transactional delete, with the same open–check–close sequence
    ''' before the scope.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoDeContaBO As PagamentoDeContaBO, Optional IcSincronizando As Boolean = False)
        Try

            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoDeContaBO.DefinirBDados(Me.BDados)
                PagamentoDeContaBO._excluir()
                ts.Complete()
            End Using

        Catch Ex As Exception
            Throw Ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region " Métodos Compartilhados Privados "

    ''' <summary>
    ''' Calls Contexto._obterUsuario on each check, then matches dsMetodo against the five literal
    ''' names "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir", and each of them sets
    ''' True. Any other string throws ErroGenericoException instead of returning False. For example,
    ''' _acessoPermitido("Salvar") throws even though a caller tests the result with If Not.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim tEhPermitido As Boolean = False

        Dim USUARIO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"

                tEhPermitido = True

            Case "Incluir"

                tEhPermitido = True

            Case "Alterar"

                tEhPermitido = True

            Case "Excluir"

                tEhPermitido = True

            Case "Impremir"

                tEhPermitido = True

            Case Else

                ' The message joins dsMetodo with the support text before formatting, so the value
                ' passed in appears inside the exception text.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return tEhPermitido

    End Function

#End Region


End Class
