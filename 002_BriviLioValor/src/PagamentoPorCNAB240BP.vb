' Loads and persists payment records for CNAB240 files through a business layer. Reads go through
' a DAL built by FabricaDeDados, and each row returned by its data reader is turned into a
' PagamentoPorCNAB240BO; writes are delegated to each BO's own _salvar, _incluir, _alterar or
' _excluir. Every public method follows the same order: open BDados, call _acessoPermitido, do the
' work, then close BDados in Finally. The Friend _consultar and _obter variants leave the
' connection alone so they can run inside a caller's open connection. The batch and single Salvar
' and Excluir methods run their work inside a new TransactionScope.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class PagamentoPorCNAB240BP
    ''' <summary>
    ''' Database wrapper shared by every method of this instance. It is handed to each BO, through
    ''' the BO's constructor or DefinirBDados, so that BO work runs on this same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose context _acessoPermitido loads through Contexto._obterUsuario on every call.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Event AndamentoPagamentoPorCNAB240(DsAndamento As String)

    ''' <summary>
    ''' The parameterless constructor always throws, so an instance can only be built with a module
    ''' or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoPorCNAB240BP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados with an empty second argument. For a module
    ''' value not listed here, _BDados stays Nothing, and the first BDados.AbrirConexao then raises
    ''' a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Geral
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Geral, "")
            Case Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.ProcessoELeilao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ProcessoELeilao, "")
            Case Enumerador.ModuloSistema.SGLProcesso
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SGLProcesso, "")
            Case Enumerador.ModuloSistema.SquadCobranca
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SquadCobranca, "")
            Case Enumerador.ModuloSistema.SCE_Configuracao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SCE_Configuracao, "")
            Case Enumerador.ModuloSistema.SGLConfiguracao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SGLConfiguracao, "")
            Case Enumerador.ModuloSistema.DataBrokerWEB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DataBrokerWEB, "")
            Case Enumerador.ModuloSistema.InclusoesDirecionadas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.InclusoesDirecionadas, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already holds, so this object works on that caller's
    ''' connection instead of creating a new one.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

#Region "Métodos públicos"


    ''' <summary>
    ''' Returns one BO per row from the DAL query, in reader order. When nothing matches, the result
    ''' is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdArquivoCNAB240 As Integer = 0, Optional CdLoteArquivoCNAB240 As Integer = 0, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoRegistroLoteArquivoCNAB240 As Integer = 0) As List(Of PagamentoPorCNAB240BO)
        Dim _PagamentoPorCNAB240DAL As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _PagamentoPorCNAB240BOs As New List(Of PagamentoPorCNAB240BO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _PagamentoPorCNAB240DAL._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)

            Do While dr.Read()
                ' Each BO is built with BDados, so it is bound to this connection for any later
                ' _salvar, _alterar or _excluir call.
                Dim PagamentoPorCNAB240BO As New PagamentoPorCNAB240BO(BDados)
                With PagamentoPorCNAB240BO
                    ' Columns that are DBNull become 0, so a null column and a stored zero look
                    ' the same in the BO.
                    If Not dr("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = dr("Cd_ArquivoCNAB240") Else .CdArquivoCNAB240 = 0
                    If Not dr("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = dr("Cd_LoteArquivoCNAB240") Else .CdLoteArquivoCNAB240 = 0
                    If Not dr("Cd_Pagamento") Is DBNull.Value Then .CdPagamento = dr("Cd_Pagamento") Else .CdPagamento = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = dr("No_RegistroLoteArquivoCNAB240") Else .NoRegistroLoteArquivoCNAB240 = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                _PagamentoPorCNAB240BOs.Add(PagamentoPorCNAB240BO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or the read throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return _PagamentoPorCNAB240BOs
    End Function

    ''' <summary>
    ''' At least one key must be non-zero; otherwise a plain Exception is thrown before any database
    ''' access. For example, all zeros throws, while CdPagamento = 5 with the rest 0 goes on to the
    ''' DAL. The ByRef arguments are only read here, never assigned.
    ''' </summary>
    Public Function Obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As PagamentoPorCNAB240BO
        If ((CdArquivoCNAB240 = 0) And (CdLoteArquivoCNAB240 = 0) And (CdPagamento = 0) And (CdPessoaUsuaria = 0) And (NoRegistroLoteArquivoCNAB240 = 0)) Then Throw New Exception("Erro na consulta da PagamentoPorCNAB240, não foi informado o código para pesquisa")

        Dim _PagamentoPorCNAB240DAL As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
        Dim dr As Common.DbDataReader

        Dim PagamentoPorCNAB240BO As PagamentoPorCNAB240BO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _PagamentoPorCNAB240DAL._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)

            ' Only the first row is mapped; any further rows are ignored. When there are no rows,
            ' Nothing is returned.
            If dr.Read() Then
                PagamentoPorCNAB240BO = New PagamentoPorCNAB240BO(BDados)

                With PagamentoPorCNAB240BO
                    If Not dr("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = dr("Cd_ArquivoCNAB240") Else .CdArquivoCNAB240 = 0
                    If Not dr("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = dr("Cd_LoteArquivoCNAB240") Else .CdLoteArquivoCNAB240 = 0
                    If Not dr("Cd_Pagamento") Is DBNull.Value Then .CdPagamento = dr("Cd_Pagamento") Else .CdPagamento = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = dr("No_RegistroLoteArquivoCNAB240") Else .NoRegistroLoteArquivoCNAB240 = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return PagamentoPorCNAB240BO
    End Function

#End Region

#Region "Métodos Internos"

    ''' <summary>
    ''' Same mapping as Consultar but with no AbrirConexao or FecharConexao. The caller must already
    ''' have BDados open, and the connection stays open afterwards; only the reader is closed.
    ''' </summary>
    Friend Function _consultar(Optional CdArquivoCNAB240 As Integer = 0, Optional CdLoteArquivoCNAB240 As Integer = 0, Optional CdPagamento As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NoRegistroLoteArquivoCNAB240 As Integer = 0) As List(Of PagamentoPorCNAB240BO)
        Dim _PagamentoPorCNAB240DAL As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim _PagamentoPorCNAB240BOs As New List(Of PagamentoPorCNAB240BO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _PagamentoPorCNAB240DAL._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)

            Do While dr.Read()
                Dim PagamentoPorCNAB240BO As New PagamentoPorCNAB240BO(BDados)
                With PagamentoPorCNAB240BO
                    If Not dr("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = dr("Cd_ArquivoCNAB240") Else .CdArquivoCNAB240 = 0
                    If Not dr("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = dr("Cd_LoteArquivoCNAB240") Else .CdLoteArquivoCNAB240 = 0
                    If Not dr("Cd_Pagamento") Is DBNull.Value Then .CdPagamento = dr("Cd_Pagamento") Else .CdPagamento = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = dr("No_RegistroLoteArquivoCNAB240") Else .NoRegistroLoteArquivoCNAB240 = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                _PagamentoPorCNAB240BOs.Add(PagamentoPorCNAB240BO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return _PagamentoPorCNAB240BOs
    End Function

    ''' <summary>
    ''' Same key check and single-row mapping as Obter, but it relies on the caller's open
    ''' connection and leaves it open. This suits calls from inside another class's transaction.
    ''' </summary>
    Friend Function _obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdLoteArquivoCNAB240 As Integer, ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRegistroLoteArquivoCNAB240 As Integer) As PagamentoPorCNAB240BO
        If ((CdArquivoCNAB240 = 0) And (CdLoteArquivoCNAB240 = 0) And (CdPagamento = 0) And (CdPessoaUsuaria = 0) And (NoRegistroLoteArquivoCNAB240 = 0)) Then Throw New Exception("Erro na consulta da PagamentoPorCNAB240, não foi informado o código para pesquisa")

        Dim _PagamentoPorCNAB240DAL As IPagamentoPorCNAB240DAL = FabricaDeDados.FabricarPagamentoPorCNAB240DAL()
        Dim dr As Common.DbDataReader

        Dim PagamentoPorCNAB240BO As PagamentoPorCNAB240BO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            dr = _PagamentoPorCNAB240DAL._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPagamento, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)

            If dr.Read() Then
                PagamentoPorCNAB240BO = New PagamentoPorCNAB240BO(BDados)

                With PagamentoPorCNAB240BO
                    If Not dr("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = dr("Cd_ArquivoCNAB240") Else .CdArquivoCNAB240 = 0
                    If Not dr("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = dr("Cd_LoteArquivoCNAB240") Else .CdLoteArquivoCNAB240 = 0
                    If Not dr("Cd_Pagamento") Is DBNull.Value Then .CdPagamento = dr("Cd_Pagamento") Else .CdPagamento = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = dr("No_RegistroLoteArquivoCNAB240") Else .NoRegistroLoteArquivoCNAB240 = 0
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return PagamentoPorCNAB240BO
    End Function

#End Region

    ''' <summary>
    ''' Saves every changed BO in the list as one unit. If any _salvar throws, none of the changes
    ''' are committed.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorCNAB240BO As List(Of PagamentoPorCNAB240BO))
        Try
            BDados.AbrirConexao()
            ' The permission check runs on its own short-lived connection, which is closed before
            ' the scope starts. The connection used for the saves is then opened while the
            ' TransactionScope is active.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each PagamentoPorCNAB240 As PagamentoPorCNAB240BO In PagamentoPorCNAB240BO
                    ' Objects whose FoiAtualizado is false are skipped entirely. Changed ones are
                    ' rebound to this connection before _salvar, replacing whatever BancoDeDados
                    ' they were created with.
                    If PagamentoPorCNAB240.FoiAtualizado() Then
                        PagamentoPorCNAB240.DefinirBDados(BDados)
                        PagamentoPorCNAB240._salvar()
                    End If
                Next

                ' Complete is reached only after every save succeeds. An exception leaves the
                ' Using block without it, so disposing the scope rolls the transaction back.
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object save with the same open, check, close, reopen-in-scope order. Unlike the list
    ''' overload, it does not check FoiAtualizado, so _salvar is always called.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                PagamentoPorCNAB240BO.DefinirBDados(BDados)
                PagamentoPorCNAB240BO._salvar()

                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns an empty BO bound to BDados. The connection is
    ''' closed in Finally after the object is created, so saving the BO later goes through a method
    ''' that reopens the connection.
    ''' </summary>
    Public Function Novo() As PagamentoPorCNAB240BO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New PagamentoPorCNAB240BO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns the integer produced by the BO's _incluir. Unlike Salvar, no TransactionScope is
    ''' created here, so the insert runs directly on the opened connection.
    ''' </summary>
    Public Function Incluir(ByRef PagamentoPorCNAB240 As PagamentoPorCNAB240BO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            PagamentoPorCNAB240.DefinirBDados(BDados)
            Return PagamentoPorCNAB240._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Rebinds the BO to this connection and calls _alterar without a TransactionScope. Any error
    ''' is rethrown after the connection is closed.
    ''' </summary>
    Public Sub Alterar(ByRef PagamentoPorCNAB240 As PagamentoPorCNAB240BO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            PagamentoPorCNAB240.DefinirBDados(BDados)
            PagamentoPorCNAB240._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list with no FoiAtualizado filter. All deletions share one new
    ''' TransactionScope, so a failure on any item rolls back the ones already deleted in this call.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorCNAB240BO As List(Of PagamentoPorCNAB240BO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each PagamentoPorCNAB240 As PagamentoPorCNAB240BO In PagamentoPorCNAB240BO
                    PagamentoPorCNAB240.DefinirBDados(BDados)
                    PagamentoPorCNAB240._excluir()
                Next

                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object delete with the same order: permission check on its own connection, then
    ''' _excluir on a connection reopened inside a new TransactionScope.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorCNAB240BO As PagamentoPorCNAB240BO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                PagamentoPorCNAB240BO.DefinirBDados(BDados)
                PagamentoPorCNAB240BO._excluir()

                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario with BDados, which is why every caller opens
    ''' the connection first. For the five recognized method names it returns True. Any other name
    ''' throws ErroGenericoException with the name in the message, so a misspelled name at a call
    ''' site fails at run time.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim IcPermitido As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : IcPermitido = True
            Case "Incluir" : IcPermitido = True
            Case "Alterar" : IcPermitido = True
            Case "Excluir" : IcPermitido = True
            Case "Imprimir" : IcPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcPermitido
    End Function
End Class
