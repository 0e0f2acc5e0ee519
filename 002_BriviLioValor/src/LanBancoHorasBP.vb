''' <summary>
''' Serves banco-de-horas entries (LanBancoHorasBO) to callers: it reads them through the
''' ILanBancoHorasDAL made by FabricaDeDados and hands writes to each BO's own _salvar, _incluir,
''' _alterar and _excluir after giving it this class's BancoDeDados. Every public method opens the
''' connection, runs _acessoPermitido, does its work and closes the connection in Finally. Salvar
''' and Excluir close the connection after the check and reopen it inside a new TransactionScope, so
''' a batch either completes as a whole or is discarded. The Friend members _consultar and _obter
''' leave the connection alone and rely on the caller to have opened it, which suits callers that
''' pass in a shared BancoDeDados through the Friend constructor.
''' </summary>
Public Class LanBancoHorasBP
    ''' <summary>
    ''' Data access shared by this class and by every BO it creates or loads; each one receives it
    ''' through its constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Always throws, so an instance can only be built with a module or with an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LanBancoHorasBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with an empty second argument; a module
    ''' value not listed leaves _BDados as Nothing, so any later method that calls
    ''' BDados.AbrirConexao would fail with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Atendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Atendimento, "")
            Case Comum.Enumerador.ModuloSistema.Automovel
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Automovel, "")
            Case Comum.Enumerador.ModuloSistema.ControleDoacaoSangue
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDoacaoSangue, "")
            Case Comum.Enumerador.ModuloSistema.FaturamentoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FaturamentoVenda, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.MalaDireta
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MalaDireta, "")
            Case Comum.Enumerador.ModuloSistema.Planejamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Planejamento, "")
            Case Comum.Enumerador.ModuloSistema.Portal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Portal, "")
            Case Comum.Enumerador.ModuloSistema.ControleEquipamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleEquipamento, "")
            Case Comum.Enumerador.ModuloSistema.Score
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Score, "")
            Case Comum.Enumerador.ModuloSistema.Ponto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Ponto, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of building one per module, so this class
    ''' works on the same connection, and any transaction it is in, as the code that passed it.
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

    Public Event AndamentoLanBancoHoras(ByVal DsAndamento As String)

#Region "Consultar - Obter - Novo"
    ''' <summary>
    ''' Zero and Nothing are the defaults for every filter and are passed to the DAL unchanged; what
    ''' they select is decided there. Returns an empty list, never Nothing, when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As Date = Nothing, Optional ByVal NoLancamentoBancoHoras As Integer = 0) As List(Of LanBancoHorasBO)
        Dim oDAO As ILanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oConsLanBancoHoras As New List(Of LanBancoHorasBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oReader = oDAO._consultar(BDados, CdFuncionario, CdPessoaUsuaria, DtLancamento, NoLancamentoBancoHoras)
            Do While oReader.Read
                ' Each row gets a new BO bound to the same BDados, so later saves through that BO
                ' use this class's connection.
                Dim oLanBancoHoras As New LanBancoHorasBO(BDados)
                With oLanBancoHoras
                    ' A NULL column falls back to a neutral default: 0 for codes, numbers and
                    ' types, False for flags, String.Empty for the history text and Nothing for
                    ' the date. For example, a row with Ic_Sincronizado NULL loads as
                    ' IcSincronizado = False.
                    If oReader("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = oReader("Cd_Funcionario") Else .CdFuncionario = 0
                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oReader("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oReader("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = oReader("Fl_Digitado") Else .FlDigitado = False
                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If oReader("Nm_Historico") IsNot DBNull.Value Then .NmHistorico = oReader("Nm_Historico") Else .NmHistorico = String.Empty
                    If oReader("No_LancamentoBancoHoras") IsNot DBNull.Value Then .NoLancamentoBancoHoras = oReader("No_LancamentoBancoHoras") Else .NoLancamentoBancoHoras = 0
                    ' NULL minutes and balance are set to Nothing, which becomes the default value
                    ' of the property's type.
                    If oReader("Qt_Minutos") IsNot DBNull.Value Then .QtMinutos = oReader("Qt_Minutos") Else .QtMinutos = Nothing
                    If oReader("Qt_Saldo") IsNot DBNull.Value Then .QtSaldo = oReader("Qt_Saldo") Else .QtSaldo = Nothing
                    If oReader("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = oReader("Tp_Lancamento") Else .TpLancamento = 0
                    If oReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                oConsLanBancoHoras.Add(oLanBancoHoras)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection is closed even when the permission
            ' check or the read throws.
            BDados.FecharConexao()
            If oReader IsNot Nothing Then oReader.Close()
        End Try

        Return oConsLanBancoHoras
    End Function

    ''' <summary>
    ''' Loads one entry by key. It reads only the first row the DAL returns and returns Nothing when
    ''' there is none.
    ''' </summary>
    Public Function Obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoBancoHoras As Integer) As LanBancoHorasBO
        ' Throws only when all four keys are empty. Because And evaluates every operand, a call
        ' with CdFuncionario = 5 and the other three at 0 or Nothing still passes, so one key
        ' alone is enough to reach the query.
        If CdFuncionario = 0 And CdPessoaUsuaria = 0 And DtLancamento = Nothing And NoLancamentoBancoHoras = 0 Then Throw New Exception("Erro na consulta da LanBancoHoras, não foi informado o código para pesquisa")
        Dim oDAO As ILanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
        Dim oReader As Common.DbDataReader
        Dim oLanBancoHoras As LanBancoHorasBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oReader = oDAO._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtLancamento, NoLancamentoBancoHoras)
            ' If is used rather than a loop, so only the first row is mapped; any further rows are
            ' ignored.
            If oReader.Read Then
                oLanBancoHoras = New LanBancoHorasBO(BDados)
                With oLanBancoHoras
                    If oReader("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = oReader("Cd_Funcionario") Else .CdFuncionario = 0
                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oReader("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oReader("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = oReader("Fl_Digitado") Else .FlDigitado = False
                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If oReader("Nm_Historico") IsNot DBNull.Value Then .NmHistorico = oReader("Nm_Historico") Else .NmHistorico = String.Empty
                    If oReader("No_LancamentoBancoHoras") IsNot DBNull.Value Then .NoLancamentoBancoHoras = oReader("No_LancamentoBancoHoras") Else .NoLancamentoBancoHoras = 0
                    If oReader("Qt_Minutos") IsNot DBNull.Value Then .QtMinutos = oReader("Qt_Minutos") Else .QtMinutos = Nothing
                    If oReader("Qt_Saldo") IsNot DBNull.Value Then .QtSaldo = oReader("Qt_Saldo") Else .QtSaldo = Nothing
                    If oReader("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = oReader("Tp_Lancamento") Else .TpLancamento = 0
                    If oReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oReader("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oReader IsNot Nothing Then oReader.Close()
        End Try
        Return oLanBancoHoras
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it neither opens nor closes BDados. The caller must
    ''' already have the connection open, for example inside its own transaction. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFuncionario As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As Date = Nothing, Optional ByVal NoLancamentoBancoHoras As Integer = 0) As List(Of LanBancoHorasBO)
        Dim oDAO As ILanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
        Dim oReader As Common.DbDataReader = Nothing
        Dim oConsLanBancoHoras As New List(Of LanBancoHorasBO)

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oReader = oDAO._consultar(BDados, CdFuncionario, CdPessoaUsuaria, DtLancamento, NoLancamentoBancoHoras)
            Do While oReader.Read
                Dim oLanBancoHoras As New LanBancoHorasBO(BDados)
                With oLanBancoHoras
                    If oReader("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = oReader("Cd_Funcionario") Else .CdFuncionario = 0
                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oReader("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oReader("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = oReader("Fl_Digitado") Else .FlDigitado = False
                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If oReader("Nm_Historico") IsNot DBNull.Value Then .NmHistorico = oReader("Nm_Historico") Else .NmHistorico = String.Empty
                    If oReader("No_LancamentoBancoHoras") IsNot DBNull.Value Then .NoLancamentoBancoHoras = oReader("No_LancamentoBancoHoras") Else .NoLancamentoBancoHoras = 0
                    If oReader("Qt_Minutos") IsNot DBNull.Value Then .QtMinutos = oReader("Qt_Minutos") Else .QtMinutos = Nothing
                    If oReader("Qt_Saldo") IsNot DBNull.Value Then .QtSaldo = oReader("Qt_Saldo") Else .QtSaldo = Nothing
                    If oReader("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = oReader("Tp_Lancamento") Else .TpLancamento = 0
                    If oReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oReader("No_CheckSum") Else .NoCheckSum = 0
                End With
                oConsLanBancoHoras.Add(oLanBancoHoras)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If oReader IsNot Nothing Then oReader.Close()
        End Try
        Return oConsLanBancoHoras
    End Function

    ''' <summary>
    ''' Same as Obter, including the all-keys-empty guard, but without opening or closing the
    ''' connection. The caller owns the connection state.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncionario As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoBancoHoras As Integer) As LanBancoHorasBO
        If CdFuncionario = 0 And CdPessoaUsuaria = 0 And DtLancamento = Nothing And NoLancamentoBancoHoras = 0 Then Throw New Exception("Erro na consulta da LanBancoHoras, não foi informado o código para pesquisa")
        Dim oDAO As ILanBancoHorasDAL = FabricaDeDados.FabricarLanBancoHorasDAL
        Dim oReader As Common.DbDataReader
        Dim oLanBancoHoras As LanBancoHorasBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            oReader = oDAO._obter(BDados, CdFuncionario, CdPessoaUsuaria, DtLancamento, NoLancamentoBancoHoras)
            If oReader.Read Then
                oLanBancoHoras = New LanBancoHorasBO(BDados)
                With oLanBancoHoras
                    If oReader("Cd_Funcionario") IsNot DBNull.Value Then .CdFuncionario = oReader("Cd_Funcionario") Else .CdFuncionario = 0
                    If oReader("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = oReader("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If oReader("Dt_Lancamento") IsNot DBNull.Value Then .DtLancamento = oReader("Dt_Lancamento") Else .DtLancamento = Nothing
                    If oReader("Fl_Digitado") IsNot DBNull.Value Then .FlDigitado = oReader("Fl_Digitado") Else .FlDigitado = False
                    If oReader("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = oReader("Ic_Sincronizado") Else .IcSincronizado = False
                    If oReader("Nm_Historico") IsNot DBNull.Value Then .NmHistorico = oReader("Nm_Historico") Else .NmHistorico = String.Empty
                    If oReader("No_LancamentoBancoHoras") IsNot DBNull.Value Then .NoLancamentoBancoHoras = oReader("No_LancamentoBancoHoras") Else .NoLancamentoBancoHoras = 0
                    If oReader("Qt_Minutos") IsNot DBNull.Value Then .QtMinutos = oReader("Qt_Minutos") Else .QtMinutos = Nothing
                    If oReader("Qt_Saldo") IsNot DBNull.Value Then .QtSaldo = oReader("Qt_Saldo") Else .QtSaldo = Nothing
                    If oReader("Tp_Lancamento") IsNot DBNull.Value Then .TpLancamento = oReader("Tp_Lancamento") Else .TpLancamento = 0
                    If oReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = oReader("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oReader IsNot Nothing Then oReader.Close()
        End Try
        Return oLanBancoHoras
    End Function

#End Region
#Region "Salvar - Novo - Incluir - Excluir - Alterar"
    ''' <summary>
    ''' Saves a batch in one new transaction. Only entries whose FoiAtualizado is True are written.
    ''' An empty list, or one with no changed entries, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LanBancoHorasBO As List(Of LanBancoHorasBO))

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection opened for the permission check is closed before the scope begins. It
            ' is opened again inside the scope so that the work runs after the new transaction has
            ' started.
            BDados.FecharConexao()
            ' RequiresNew always starts a separate transaction, even when the caller already has
            ' an ambient one, so this batch commits or rolls back by itself.
            Using oScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                For Each oLanBancoHo As LanBancoHorasBO In LanBancoHorasBO
                    If oLanBancoHo.FoiAtualizado Then
                        ' Each BO is pointed at this class's BDados before saving, whichever
                        ' BancoDeDados it was built with.
                        oLanBancoHo.DefinirBDados(BDados)
                        oLanBancoHo._salvar()
                    End If
                Next

                ' Complete is reached only after every item saved. If any _salvar throws, the
                ' scope is disposed without Complete, and none of the batch is committed.
                oScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-entry form of Salvar. It skips the FoiAtualizado test, so the entry is always passed
    ''' to _salvar, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LanBancoHorasBO As LanBancoHorasBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using oScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                LanBancoHorasBO.DefinirBDados(BDados)
                LanBancoHorasBO._salvar()

                oScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsaved BO bound to BDados. The connection is opened only for the "Alterar"
    ''' permission check; nothing is written here.
    ''' </summary>
    Public Function Novo() As LanBancoHorasBO
        Dim oLanBancoHoras As LanBancoHorasBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            oLanBancoHoras = New LanBancoHorasBO(BDados)
            ' Assigning to the function name sets the return value; the function then exits
            ' normally through Finally.
            Novo = oLanBancoHoras
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. Unlike Salvar and Excluir, it opens no
    ''' TransactionScope, so it runs in whatever ambient transaction the caller has, if any.
    ''' </summary>
    Public Function Incluir(ByRef LanBancoHoras As LanBancoHorasBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            LanBancoHoras.DefinirBDados(BDados)
            ' The Return value is kept while Finally still runs, so the connection is closed after
            ' _incluir completes.
            Return LanBancoHoras._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one entry on the open connection with no TransactionScope of its own, like Incluir.
    ''' </summary>
    Public Sub Alterar(ByRef LanBancoHoras As LanBancoHorasBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LanBancoHoras.DefinirBDados(BDados)
            LanBancoHoras._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every entry in the list, with no FoiAtualizado filter, in one new transaction. If
    ''' any _excluir throws, Complete is skipped and none of the deletes is committed.
    ''' </summary>
    Public Sub Excluir(ByRef LanBancoHorasBO As List(Of LanBancoHorasBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using oScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Each entry is bound to this class's BDados before its delete, so all deletes run
                ' on the connection opened inside the scope.
                For Each oLanBancoHorasBO As LanBancoHorasBO In LanBancoHorasBO
                    oLanBancoHorasBO.DefinirBDados(BDados)
                    oLanBancoHorasBO._excluir()
                Next

                oScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-entry form of Excluir. It uses the same close-then-reopen pattern so the delete runs
    ''' inside its own RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef LanBancoHorasBO As LanBancoHorasBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using oScope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                LanBancoHorasBO.DefinirBDados(BDados)
                LanBancoHorasBO._excluir()
                oScope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


#End Region

#Region "Seguranca"
    ''' <summary>
    ''' Looks up the user through Contexto._obterUsuario on every call, then decides by method name
    ''' alone. "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir" all return True. Any
    ''' other name throws ErroGenericoException instead of returning False, so the callers' "not
    ''' permitted" throws are reached only if this Select returns False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim oBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Dim lcAcessoPermitido As Boolean = False
        Select Case dsMetodo
            Case "Consultar"
                lcAcessoPermitido = True
            Case "Incluir"
                lcAcessoPermitido = True
            Case "Alterar"
                lcAcessoPermitido = True
            Case "Excluir"
                lcAcessoPermitido = True
            Case "Impremir"
                lcAcessoPermitido = True
            Case Else
                ' The method name is inserted into the message. For example, dsMetodo = "Imprimir"
                ' does not match "Impremir" and ends up here, giving "O usuário não tem permissão
                ' para modulo  : Imprimir procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return lcAcessoPermitido
    End Function
#End Region
End Class
