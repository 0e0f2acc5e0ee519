''' <summary>
''' Wraps data access for expense payments (PagamentoDeDespesaBO) behind a permission check, a
''' connection object and, for saves and deletes, a transaction. Each public method opens the shared
''' BancoDeDados, calls _acessoPermitido, and then either reads rows through the
''' IPagamentoDeDespesaDAL from FabricaDeDados or hands the BancoDeDados to each BO before calling
''' its _salvar, _incluir, _alterar or _excluir. The Friend _consultar and _obter repeat the read
''' logic without opening or closing the connection, so code already holding an open connection can
''' reuse it. Every method closes the connection in a Finally block.
''' </summary>
Public Class PagamentoDeDespesaBP

    ''' <summary>
    ''' Database object that this class and every BO it builds or saves share. It is set once by a
    ''' constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Throws unconditionally, so an instance can only be built with a module and a user.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoDeDespesaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module value creates a BancoDeDados for that same module with an empty second
    ''' argument. A value that matches no Case leaves _BDados as Nothing. The ByRef parameters are
    ''' only read, never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Valor.Comum.Enumerador.ModuloSistema.Audit
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Audit, "")
            Case Valor.Comum.Enumerador.ModuloSistema.ControleServidor
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.ControleServidor, "")
            Case Valor.Comum.Enumerador.ModuloSistema.GeradorDeCargaTributaria
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.GeradorDeCargaTributaria, "")
            Case Valor.Comum.Enumerador.ModuloSistema.TaxaNetAdmin
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.TaxaNetAdmin, "")
            Case Valor.Comum.Enumerador.ModuloSistema.TaxaNetCompany
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.TaxaNetCompany, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Valor, "")
            Case Valor.Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Valor.Comum.Enumerador.ModuloSistema.GeradorDeCarga
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.GeradorDeCarga, "")
            Case Valor.Comum.Enumerador.ModuloSistema.ValorWEB
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.ValorWEB, "")
            Case Valor.Comum.Enumerador.ModuloSistema.FOP
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.FOP, "")
            Case Valor.Comum.Enumerador.ModuloSistema.EnviadorDeMensagem
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.EnviadorDeMensagem, "")
            Case Valor.Comum.Enumerador.ModuloSistema.ADM
                Me._BDados = New BancoDeDados(Valor.Comum.Enumerador.ModuloSistema.ADM, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Takes an existing BancoDeDados instead of creating one. Code inside the assembly can then
    ''' run the Friend _consultar/_obter on a connection it already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Returns the same instance held in _BDados, not a copy, so callers share its connection
    ''' state.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    '''-----------------------------------------------------------------------------
    ''' <summary>
    ''' Evento que informa o andamento do processamento dos pagamentos de despesa
    ''' </summary>
    ''' <param name="DsAndamento">Descrição do andamento</param>
    '''-----------------------------------------------------------------------------
    Public Event AndamentoPagamentoDeDespesa(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one BO per row the DAL returns for the three filters, which default to 0. An empty
    ''' result gives an empty list, not Nothing. The connection is opened before the permission
    ''' check and DAL call and closed in Finally on both success and failure.
    ''' </summary>
    Public Function Consultar(Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoDespesa As Integer = 0) As List(Of PagamentoDeDespesaBO)
        Dim daoPagamentoDeDespesa As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL
        Dim drPagamentoDeDespesa As System.Data.Common.DbDataReader = Nothing
        Dim dlPagamentoDeDespesa As New List(Of PagamentoDeDespesaBO)

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL gets this class's BancoDeDados, so the query runs on the connection opened
            ' above.
            drPagamentoDeDespesa = daoPagamentoDeDespesa._consultar(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)

            While drPagamentoDeDespesa.Read()
                ' Each BO is bound to the same BancoDeDados. A later save through this class
                ' rebinds it anyway with DefinirBDados.
                Dim PagamentoDeDespesaBO As New PagamentoDeDespesaBO(Me.BDados)
                With PagamentoDeDespesaBO
                    ' Every column maps DBNull to a default: 0 for the integers and False for
                    ' Ic_Sincronizado. A null Cd_Pagamento therefore reads back as 0, the same as
                    ' a stored 0.
                    If Not drPagamentoDeDespesa.Item("Cd_Pagamento") Is DBNull.Value Then
                        .CdPagamento = CInt(drPagamentoDeDespesa.Item("Cd_Pagamento"))
                    Else
                        .CdPagamento = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drPagamentoDeDespesa.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drPagamentoDeDespesa.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drPagamentoDeDespesa.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = CInt(drPagamentoDeDespesa.Item("No_Despesa"))
                    Else
                        .NoDespesa = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drPagamentoDeDespesa.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dlPagamentoDeDespesa.Add(PagamentoDeDespesaBO)
            End While

        Catch ex As Exception
            ' Rethrows so the Finally block still closes the connection and the reader before the
            ' error reaches the caller.
            Throw ex
        Finally
            ' Runs on success and on failure. The connection is closed first, then the reader if
            ' the DAL call got as far as returning one.
            Me.BDados.FecharConexao()
            If drPagamentoDeDespesa IsNot Nothing Then
                drPagamentoDeDespesa.Close()
            End If
        End Try

        ' Returns the list built so far. With no rows this is an empty list.
        Return dlPagamentoDeDespesa
    End Function

    ''' <summary>
    ''' Needs at least one non-zero key. For example, (0, 0, 0) throws before any database work,
    ''' while (0, 0, 5) proceeds with only NoDespesa set. Returns Nothing when the query yields no
    ''' row.
    ''' </summary>
    Public Function Obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As PagamentoDeDespesaBO
        If CdPagamento = 0 And CdPessoaUsuaria = 0 And NoDespesa = 0 Then
            Throw New Exception("Erro na consulta da PagamentoDeDespesa, não foi informado o código para pesquisa")
        End If

        Dim daoPagamentoDeDespesa As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL
        Dim drPagamentoDeDespesa As System.Data.Common.DbDataReader
        Dim PagamentoDeDespesaBO As PagamentoDeDespesaBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drPagamentoDeDespesa = daoPagamentoDeDespesa._obter(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)

            ' Only the first row is mapped; any further rows the DAL returns are ignored.
            If drPagamentoDeDespesa.Read Then

                PagamentoDeDespesaBO = New PagamentoDeDespesaBO(Me.BDados)
                With PagamentoDeDespesaBO
                    If Not drPagamentoDeDespesa.Item("Cd_Pagamento") Is DBNull.Value Then
                        .CdPagamento = CInt(drPagamentoDeDespesa.Item("Cd_Pagamento"))
                    Else
                        .CdPagamento = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drPagamentoDeDespesa.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drPagamentoDeDespesa.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drPagamentoDeDespesa.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = CInt(drPagamentoDeDespesa.Item("No_Despesa"))
                    Else
                        .NoDespesa = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drPagamentoDeDespesa.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If drPagamentoDeDespesa IsNot Nothing Then
                drPagamentoDeDespesa.Close()
            End If
        End Try

        ' Nothing when Read returned False on the first call.
        Return PagamentoDeDespesaBO
    End Function


    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection. The caller owns the
    ''' connection state, for example an open connection inside a transaction, and must have it
    ''' ready before calling.
    ''' </summary>
    Friend Function _consultar(Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoDespesa As Integer = 0) As List(Of PagamentoDeDespesaBO)
        Dim daoPagamentoDeDespesa As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL
        Dim drPagamentoDeDespesa As System.Data.Common.DbDataReader = Nothing
        Dim dlPagamentoDeDespesa As New List(Of PagamentoDeDespesaBO)

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever connection state BDados already has.
            drPagamentoDeDespesa = daoPagamentoDeDespesa._consultar(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)

            While drPagamentoDeDespesa.Read()
                Dim PagamentoDeDespesaBO As New PagamentoDeDespesaBO(Me.BDados)
                With PagamentoDeDespesaBO
                    If Not drPagamentoDeDespesa.Item("Cd_Pagamento") Is DBNull.Value Then
                        .CdPagamento = CInt(drPagamentoDeDespesa.Item("Cd_Pagamento"))
                    Else
                        .CdPagamento = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drPagamentoDeDespesa.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drPagamentoDeDespesa.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drPagamentoDeDespesa.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = CInt(drPagamentoDeDespesa.Item("No_Despesa"))
                    Else
                        .NoDespesa = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drPagamentoDeDespesa.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                dlPagamentoDeDespesa.Add(PagamentoDeDespesaBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader. The connection stays as the caller left it.
            If drPagamentoDeDespesa IsNot Nothing Then
                drPagamentoDeDespesa.Close()
            End If
        End Try

        Return dlPagamentoDeDespesa
    End Function

    ''' <summary>
    ''' Same as Obter with the same all-zero guard, but it leaves opening and closing the connection
    ''' to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoDespesa As Integer) As PagamentoDeDespesaBO
        If CdPagamento = 0 And CdPessoaUsuaria = 0 And NoDespesa = 0 Then
            Throw New Exception("Erro na consulta da PagamentoDeDespesa, não foi informado o código para pesquisa")
        End If

        Dim daoPagamentoDeDespesa As IPagamentoDeDespesaDAL = FabricaDeDados.FabricarPagamentoDeDespesaDAL
        Dim drPagamentoDeDespesa As System.Data.Common.DbDataReader
        Dim PagamentoDeDespesaBO As PagamentoDeDespesaBO = Nothing

        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drPagamentoDeDespesa = daoPagamentoDeDespesa._obter(Me.BDados, CdPagamento, CdPessoaUsuaria, NoDespesa)

            If drPagamentoDeDespesa.Read Then

                PagamentoDeDespesaBO = New PagamentoDeDespesaBO(Me.BDados)
                With PagamentoDeDespesaBO
                    If Not drPagamentoDeDespesa.Item("Cd_Pagamento") Is DBNull.Value Then
                        .CdPagamento = CInt(drPagamentoDeDespesa.Item("Cd_Pagamento"))
                    Else
                        .CdPagamento = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drPagamentoDeDespesa.Item("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = CBool(drPagamentoDeDespesa.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Not drPagamentoDeDespesa.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = CInt(drPagamentoDeDespesa.Item("No_Despesa"))
                    Else
                        .NoDespesa = 0
                    End If
                    If Not drPagamentoDeDespesa.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drPagamentoDeDespesa.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drPagamentoDeDespesa IsNot Nothing Then
                drPagamentoDeDespesa.Close()
            End If
        End Try

        Return PagamentoDeDespesaBO
    End Function


    ''' <summary>
    ''' The permission check runs on its own short connection, which is closed before the
    ''' TransactionScope starts. The second connection is then opened inside the scope, so its work
    ''' belongs to that transaction.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoDeDespesaBO As List(Of PagamentoDeDespesaBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even if the caller already has an ambient
            ' one. These writes commit or roll back on their own, independent of the caller's
            ' outcome.
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each item As PagamentoDeDespesaBO In PagamentoDeDespesaBO
                    ' Items whose FoiAtualizado is False are skipped, so unchanged BOs cause no
                    ' database call.
                    If item.FoiAtualizado Then
                        ' Rebinds the item to this class's BancoDeDados, so it writes on the
                        ' connection opened inside the scope, whatever object it was built with.
                        item.DefinirBDados(Me.BDados)
                        item._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. If any item throws, Complete is
                ' skipped and disposing the scope rolls back all items saved so far in this call.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list Salvar with the same check-close-reopen order and RequiresNew
    ''' scope. It calls _salvar without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                PagamentoDeDespesaBO.DefinirBDados(Me.BDados)
                PagamentoDeDespesaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a BO bound to this class's BancoDeDados. The Finally block closes the connection
    ''' after the return value is built, so the BO comes back holding a closed connection until some
    ''' method reopens it.
    ''' </summary>
    Public Function Novo() As PagamentoDeDespesaBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New PagamentoDeDespesaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. No TransactionScope is created here, so
    ''' the insert runs in any ambient transaction the caller has, or in none.
    ''' </summary>
    Public Function Incluir(ByRef PagamentoDeDespesa As PagamentoDeDespesaBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            PagamentoDeDespesa.DefinirBDados(Me.BDados)
            ' The Return value is computed before Finally runs, so the connection is closed only
            ' after _incluir finishes.
            Return PagamentoDeDespesa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, the update runs without a TransactionScope of its own, on the connection
    ''' opened here.
    ''' </summary>
    Public Sub Alterar(ByRef PagamentoDeDespesa As PagamentoDeDespesaBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            PagamentoDeDespesa.DefinirBDados(Me.BDados)
            PagamentoDeDespesa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes all items in one RequiresNew transaction. An exception from any _excluir skips
    ''' Complete and undoes the deletes already done in this call. IcSincronizando is accepted but
    ''' not read in this method.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoDeDespesaBO As List(Of PagamentoDeDespesaBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Unlike the list Salvar, there is no FoiAtualizado filter: every item in the list
                ' is deleted.
                For Each item As PagamentoDeDespesaBO In PagamentoDeDespesaBO
                    item.DefinirBDados(Me.BDados)
                    item._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item form of the list Excluir, with the same permission check and its own RequiresNew
    ''' scope.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoDeDespesaBO As PagamentoDeDespesaBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                PagamentoDeDespesaBO.DefinirBDados(Me.BDados)
                PagamentoDeDespesaBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with this class's BancoDeDados, then decides
    ''' by method name alone. "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" return
    ''' True, and any other string throws. The public methods open the connection before calling
    ''' this, while the Friend ones rely on the caller's connection state.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Assigning to the function name sets the return value that the Select Case below
        ' overwrites.
        _acessoPermitido = False
        Dim UsuarioBO As UsuarioBO
        ' The loaded UsuarioBO is not read by the Select Case below. The result depends only on
        ' dsMetodo.
        UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' The match is exact and case-sensitive under the default Option Compare Binary, so
        ' "consultar" in lower case falls to Case Else.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            Case Else
                ' The name is appended to the text. For example, "Imprimir" produces "O usuário
                ' não tem permissão para modulo  : Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

End Class
