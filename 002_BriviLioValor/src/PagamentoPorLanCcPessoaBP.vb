' Reads and writes PagamentoPorLanCcPessoaBO records through one shared BancoDeDados. The public
' query and write methods each open the connection, call _acessoPermitido, and close the
' connection again in a Finally block. Queries go through the DAL returned by FabricaDeDados and
' copy each reader row into a new BO bound to BDados. Writes hand BDados to the BO through
' DefinirBDados and let the BO run its own _salvar, _incluir, _alterar or _excluir. The batch save
' and both deletes close the connection after the permission check and reopen it inside a new
' TransactionScope, so each call commits or rolls back as one unit. The Friend _consultar and
' _obter never open or close the connection, so whoever calls them must already have BDados open.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class PagamentoPorLanCcPessoaBP

    ''' <summary>
    ''' Connection holder shared by this class and every BO it creates or writes, so all BO work in
    ''' a call runs on the same connection and any ambient transaction around it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only come from one of the constructors that sets _BDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoPorLanCcPessoaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument. A module
    ''' value not listed here leaves _BDados as Nothing, so the first BDados.AbrirConexao in any
    ''' method raises NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Publico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Publico, "")
            Case Enumerador.ModuloSistema.Clientes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Clientes, "")
            Case Enumerador.ModuloSistema.Fornecedores
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fornecedores, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Cms
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cms, "")
            Case Enumerador.ModuloSistema.ContaCorrente
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ContaCorrente, "")
            Case Enumerador.ModuloSistema.Receita
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Receita, "")
            Case Enumerador.ModuloSistema.ImpostoRenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ImpostoRenda, "")
            Case Enumerador.ModuloSistema.ControleFrotas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleFrotas, "")
            Case Enumerador.ModuloSistema.FiscalNFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalNFe, "")
            Case Enumerador.ModuloSistema.FiscalNFCe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.FiscalNFCe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance shares that caller's
    ''' connection and transaction. This is the setup the Friend _consultar and _obter expect, since
    ''' they assume the connection is already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoPagamentoPorLanCcPessoa(ByVal DsAndamento As String)

#Region "Metodos de Consulta de Dados"

    ''' <summary>
    ''' Every filter defaults to 0 or Nothing, and each is passed unchanged to the DAL's _consultar.
    ''' For example, Consultar(CdPessoa:=5) sends 0, 5, 0, Nothing, 0. If no rows match, the result
    ''' is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPagamento As Integer = 0, _
                              Optional ByVal CdPessoa As Integer = 0, _
                              Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional ByVal DtLancamento As Date = Nothing, _
                              Optional ByVal NoLancamentoCcPessoa As Integer = 0) As List(Of PagamentoPorLanCcPessoaBO)
        Dim _PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        Dim _DbDataReader As Common.DbDataReader = Nothing
        Dim _PagamentoPorLanCcPessoaCor As New List(Of PagamentoPorLanCcPessoaBO)
        Try
            'Abre conexão 
            BDados.AbrirConexao()
            ' The check runs only after the connection is open, and it hands BDados to
            ' Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DbDataReader = _PagamentoPorLanCcPessoaDAL._consultar(Me.BDados, CdPagamento, _
                                                              CdPessoa, _
                                                              CdPessoaUsuaria, _
                                                              DtLancamento, _
                                                              NoLancamentoCcPessoa)
            While (_DbDataReader.Read())
                ' Each row becomes a separate BO bound to this BDados, so later writes made
                ' through that BO use the same connection holder.
                Dim _PagamentoPorLanCcPessoa As New PagamentoPorLanCcPessoaBO(Me.BDados)
                With _PagamentoPorLanCcPessoa
                    ' A NULL column is replaced with 0, False or DateTime.MinValue. Because
                    ' MinValue equals Date Nothing in VB, a NULL Dt_Lancamento cannot be told
                    ' apart from an unset date. The assignments from Object depend on implicit
                    ' conversion, so a column whose type does not convert fails at runtime.
                    If _DbDataReader("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = _DbDataReader("Cd_Pagamento") Else .CdPagamento = 0
                    If _DbDataReader("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = _DbDataReader("Cd_Pessoa") Else .CdPessoa = 0
                    If _DbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _DbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _DbDataReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = _DbDataReader("Dt_Lancamento") Else .DtLancamento = System.DateTime.MinValue
                    If _DbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _DbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _DbDataReader("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = _DbDataReader("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If _DbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _DbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _PagamentoPorLanCcPessoaCor.Add(_PagamentoPorLanCcPessoa)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike. It closes the connection and then the reader,
            ' if one was obtained.
            BDados.FecharConexao()
            If _DbDataReader IsNot Nothing Then
                _DbDataReader.Close()
            End If
        End Try
        Return _PagamentoPorLanCcPessoaCor
    End Function

    ''' <summary>
    ''' At least one key must differ from its default, or the method throws before any connection is
    ''' opened. With all keys 0 and DtLancamento Nothing (Date.MinValue), it throws. Only the first
    ''' row returned is read. If there are no rows, the result is Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdPagamento As Integer, _
                          ByRef CdPessoa As Integer, _
                          ByRef CdPessoaUsuaria As Integer, _
                          ByRef DtLancamento As Date, _
                          ByRef NoLancamentoCcPessoa As Integer) As PagamentoPorLanCcPessoaBO
        ' Uses And, not AndAlso, so all five comparisons are evaluated, which here only costs the
        ' extra tests. DtLancamento = Nothing is true exactly when the date is Date.MinValue.
        If CdPagamento = 0 And _
           CdPessoa = 0 And _
           CdPessoaUsuaria = 0 And _
           DtLancamento = Nothing And _
           NoLancamentoCcPessoa = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If

        Dim _PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        ' VB locals start as Nothing, so the IsNot Nothing test in Finally still holds if opening
        ' the connection or the permission check throws first.
        Dim _DbDataReader As Common.DbDataReader
        Dim _PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DbDataReader = _PagamentoPorLanCcPessoaDAL._obter(Me.BDados, CdPagamento, _
                                                          CdPessoa, _
                                                          CdPessoaUsuaria, _
                                                          DtLancamento, _
                                                          NoLancamentoCcPessoa)
            If (_DbDataReader.Read()) Then
                _PagamentoPorLanCcPessoa = New PagamentoPorLanCcPessoaBO(Me.BDados)
                With _PagamentoPorLanCcPessoa
                    If _DbDataReader("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = _DbDataReader("Cd_Pagamento") Else .CdPagamento = 0
                    If _DbDataReader("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = _DbDataReader("Cd_Pessoa") Else .CdPessoa = 0
                    If _DbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _DbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _DbDataReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = _DbDataReader("Dt_Lancamento") Else .DtLancamento = System.DateTime.MinValue
                    If _DbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _DbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _DbDataReader("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = _DbDataReader("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If _DbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _DbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _DbDataReader IsNot Nothing Then
                _DbDataReader.Close()
            End If
        End Try
        Return _PagamentoPorLanCcPessoa
    End Function

    ''' <summary>
    ''' Applies the same filters and the same NULL defaults as Consultar, but never opens or closes
    ''' the connection and closes only the reader. It is meant for code already working inside an
    ''' open BDados, such as an instance built with the Friend constructor during an outer
    ''' transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPagamento As Integer = 0, _
                       Optional ByVal CdPessoa As Integer = 0, _
                       Optional ByVal CdPessoaUsuaria As Integer = 0, _
                       Optional ByVal DtLancamento As Date = Nothing, _
                       Optional ByVal NoLancamentoCcPessoa As Integer = 0) As List(Of PagamentoPorLanCcPessoaBO)
        Dim _PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        Dim _DbDataReader As Common.DbDataReader = Nothing
        Dim _PagamentoPorLanCcPessoaCor As New List(Of PagamentoPorLanCcPessoaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DbDataReader = _PagamentoPorLanCcPessoaDAL._consultar(Me.BDados, CdPagamento, _
                                                              CdPessoa, _
                                                              CdPessoaUsuaria, _
                                                              DtLancamento, _
                                                              NoLancamentoCcPessoa)
            While (_DbDataReader.Read())
                Dim _PagamentoPorLanCcPessoa As New PagamentoPorLanCcPessoaBO(Me.BDados)
                With _PagamentoPorLanCcPessoa
                    If _DbDataReader("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = _DbDataReader("Cd_Pagamento") Else .CdPagamento = 0
                    If _DbDataReader("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = _DbDataReader("Cd_Pessoa") Else .CdPessoa = 0
                    If _DbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _DbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _DbDataReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = _DbDataReader("Dt_Lancamento") Else .DtLancamento = System.DateTime.MinValue
                    If _DbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _DbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _DbDataReader("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = _DbDataReader("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If _DbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _DbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                _PagamentoPorLanCcPessoaCor.Add(_PagamentoPorLanCcPessoa)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If _DbDataReader IsNot Nothing Then
                _DbDataReader.Close()
            End If
        End Try
        Return _PagamentoPorLanCcPessoaCor
    End Function

    ''' <summary>
    ''' Same key rule and single-row mapping as Obter, but it leaves the connection state to the
    ''' caller. An all-default key throws before the DAL is reached.
    ''' </summary>
    Friend Function _obter(ByRef CdPagamento As Integer, _
                           ByRef CdPessoa As Integer, _
                           ByRef CdPessoaUsuaria As Integer, _
                           ByRef DtLancamento As Date, _
                           ByRef NoLancamentoCcPessoa As Integer) As PagamentoPorLanCcPessoaBO
        If CdPagamento = 0 And _
           CdPessoa = 0 And _
           CdPessoaUsuaria = 0 And _
           DtLancamento = Nothing And _
           NoLancamentoCcPessoa = 0 Then
            Throw New Exception("Erro na consulta da PagamentoPorLanCcPessoa, não foi informado o código para pesquisa")
        End If

        Dim _PagamentoPorLanCcPessoaDAL As IPagamentoPorLanCcPessoaDAL = FabricaDeDados.FabricarPagamentoPorLanCcPessoaDAL()
        Dim _DbDataReader As Common.DbDataReader
        Dim _PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            _DbDataReader = _PagamentoPorLanCcPessoaDAL._obter(Me.BDados, CdPagamento, _
                                                          CdPessoa, _
                                                          CdPessoaUsuaria, _
                                                          DtLancamento, _
                                                          NoLancamentoCcPessoa)
            If (_DbDataReader.Read()) Then
                _PagamentoPorLanCcPessoa = New PagamentoPorLanCcPessoaBO(Me.BDados)
                With _PagamentoPorLanCcPessoa
                    If _DbDataReader("Cd_Pagamento") IsNot DBNull.Value Then .CdPagamento = _DbDataReader("Cd_Pagamento") Else .CdPagamento = 0
                    If _DbDataReader("Cd_Pessoa") IsNot DBNull.Value Then .CdPessoa = _DbDataReader("Cd_Pessoa") Else .CdPessoa = 0
                    If _DbDataReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = _DbDataReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If _DbDataReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = _DbDataReader("Dt_Lancamento") Else .DtLancamento = System.DateTime.MinValue
                    If _DbDataReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = _DbDataReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If _DbDataReader("No_LancamentoCcPessoa") IsNot DBNull.Value Then .NoLancamentoCcPessoa = _DbDataReader("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If _DbDataReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = _DbDataReader("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If _DbDataReader IsNot Nothing Then
                _DbDataReader.Close()
            End If
        End Try
        Return _PagamentoPorLanCcPessoa
    End Function

#End Region

#Region "Metodos de gravação em Lote"

    ''' <summary>
    ''' Only BOs whose FoiAtualizado is True are written, and the rest are skipped. Because every
    ''' write happens inside one RequiresNew scope, a throw from any _salvar skips Complete, and
    ''' disposing the scope rolls back the items already saved. For example, with three changed
    ''' items, if the second one throws, the first one's write is undone too.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorLanCcPessoaBO As List(Of PagamentoPorLanCcPessoaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here so that it is reopened inside the TransactionScope,
            ' where opening it can enlist it in the new transaction.
            BDados.FecharConexao()
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO In PagamentoPorLanCcPessoaBO
                    If _PagamentoPorLanCcPessoa.FoiAtualizado Then
                        ' Rebinds each BO to this BDados, so its _salvar uses the connection
                        ' opened inside the scope rather than whatever it held before.
                        _PagamentoPorLanCcPessoa.DefinirBDados(Me.BDados)
                        _PagamentoPorLanCcPessoa._salvar()
                    End If
                Next
                ' Marks the scope to commit when the Using block disposes it. Any exception thrown
                ' before this line leaves the work uncommitted.
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also runs after a throw. On success it closes the connection that was opened inside
            ' the scope.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not check FoiAtualizado, so _salvar always runs. The
    ''' scope still gives a single commit or rollback.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoPorLanCcPessoaBO.DefinirBDados(Me.BDados)
                PagamentoPorLanCcPessoaBO._salvar()
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Metodos de gravação uitilizando clientString"

    ''' <summary>
    ''' Opens the connection only for the permission check, which uses "Alterar" rather than
    ''' "Incluir". It returns an unsaved BO bound to BDados, and nothing is written. Finally closes
    ''' the connection after the BO is built, so the BO leaves with its connection closed.
    ''' </summary>
    Public Function Novo() As PagamentoPorLanCcPessoaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New PagamentoPorLanCcPessoaBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks "Incluir", binds the BO to BDados, and returns whatever Integer _incluir produces. No
    ''' TransactionScope is created here, so any transaction comes from the caller or from inside
    ''' _incluir.
    ''' </summary>
    Public Function Incluir(ByRef PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            PagamentoPorLanCcPessoa.DefinirBDados(Me.BDados)
            Return PagamentoPorLanCcPessoa._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as Incluir, but it checks "Alterar", calls _alterar, and returns nothing.
    ''' </summary>
    Public Sub Alterar(ByRef PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            PagamentoPorLanCcPessoa.DefinirBDados(Me.BDados)
            PagamentoPorLanCcPessoa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter. All deletions share one
    ''' RequiresNew scope, so one failing _excluir rolls back the items deleted before it.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorLanCcPessoaBO As List(Of PagamentoPorLanCcPessoaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope so that each item's _excluir runs on a connection tied
                ' to this transaction.
                BDados.AbrirConexao()
                For Each _PagamentoPorLanCcPessoa As PagamentoPorLanCcPessoaBO In PagamentoPorLanCcPessoaBO
                    _PagamentoPorLanCcPessoa.DefinirBDados(Me.BDados)
                    _PagamentoPorLanCcPessoa._excluir()
                Next
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a single BO inside its own new TransactionScope. It uses the same close-then-reopen
    ''' order as the list overload so the connection opens inside the scope.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorLanCcPessoaBO As PagamentoPorLanCcPessoaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TransacaoEscopo As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoPorLanCcPessoaBO.DefinirBDados(Me.BDados)
                PagamentoPorLanCcPessoaBO._excluir()
                TransacaoEscopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Acesso interno a metodos"

    ''' <summary>
    ''' The result depends only on dsMetodo. The five names listed return True, and any other string
    ''' throws ErroGenericoException. In the shown callers, a refusal therefore comes from this
    ''' exception, not from a False result.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _AcessoBool As Boolean = False
        ' This lookup runs before the name is matched, so even an unknown name first calls
        ' Contexto._obterUsuario with the current user and BDados.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                _AcessoBool = True
            Case "Incluir"
                _AcessoBool = True
            Case "Alterar"
                _AcessoBool = True
            Case "Excluir"
                _AcessoBool = True
            Case "Impremir"
                _AcessoBool = True
            Case Else
                ' The unknown name is embedded in the message, followed by the support hint.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return _AcessoBool
    End Function

#End Region

End Class
