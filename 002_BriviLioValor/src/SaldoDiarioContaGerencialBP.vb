' Business layer for daily balance records of a managerial account, each keyed by account code,
' user-person code and posting date. Every public method opens the BancoDeDados connection, runs
' the _acessoPermitido check and then does its work. That work is either reading rows from the DAL
' made by FabricaDeDados or calling the record's own _salvar, _incluir, _alterar or _excluir. The
' connection is closed in Finally. Reads turn each reader row into a SaldoDiarioContaGerencialBO,
' mapping DBNull to Nothing. Saves and deletes close the connection after the check and reopen it
' inside a new TransactionScope. The Friend _consultar and _obter leave opening and closing the
' connection to their caller.
Imports System.Transactions

Public Class SaldoDiarioContaGerencialBP

#Region "Construtor"

    ''' <summary>
    ''' Connection holder shared by every method here and handed to each record through
    ''' DefinirBDados or the record constructor, so records read or save through this same object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()
        ' Always throws, so an instance can only be built with a module or with an existing
        ' BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SaldoDiarioContaGerencialBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module builds a BancoDeDados for that same module, with an empty string as its
    ''' second argument. A module not listed here leaves _BDados as Nothing, so the first later call
    ''' to BDados.AbrirConexao fails with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.FinanceiroASCII
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinanceiroASCII, "")
            Case Comum.Enumerador.ModuloSistema.FinanceiroMSSQLSERVER
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinanceiroMSSQLSERVER, "")
            Case Comum.Enumerador.ModuloSistema.Valor_MongoDB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor_MongoDB, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
            Case Comum.Enumerador.ModuloSistema.CTeContinuo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTeContinuo, "")
            Case Comum.Enumerador.ModuloSistema.ValorMaster
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMaster, "")
            Case Comum.Enumerador.ModuloSistema.ValorOFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOFX, "")
            Case Comum.Enumerador.ModuloSistema.ValorOmega
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOmega, "")
            Case Comum.Enumerador.ModuloSistema.ValorRetaguarda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorRetaguarda, "")
            Case Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFe, "")
            Case Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFe, "")

        End Select
        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Takes the BancoDeDados given instead of building one, so this instance opens and closes the
    ''' very object its caller already works with.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Andamentos"

    Public Event AndamentoSaldoDiarioContaGerencial(DsAndamento As String)

#End Region

#Region "Métodos públicos"

#Region "Consulta"

    ''' <summary>
    ''' The defaults are 0 for both codes and Nothing for the date, and all three are passed
    ''' unchanged to the DAL, which decides how they filter. The connection is opened before the
    ''' permission check because the check also receives BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaGerencial As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamento As Date = Nothing) As Generic.List(Of SaldoDiarioContaGerencialBO)
        Dim _DAL As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL
        Dim _resultado As Common.DbDataReader = Nothing
        Dim _SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO
        Dim _lista As New Generic.List(Of SaldoDiarioContaGerencialBO)

        Try
            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _resultado = _DAL._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, DtLancamento)

            ' Every row becomes a new record bound to BDados. Columns are read by name, so the DAL
            ' query must return all nine columns with these exact names, or the indexer raises an
            ' error and the list built so far is lost.
            While _resultado.Read
                _SaldoDiarioContaGerencialBO = New SaldoDiarioContaGerencialBO(BDados)
                With _SaldoDiarioContaGerencialBO
                    ' A DBNull column is stored as Nothing. For a property of a non-nullable value
                    ' type this becomes its default, such as 0, so a null value cannot be told
                    ' apart from a stored zero.
                    If _resultado("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = _resultado("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If _resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _resultado("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _resultado("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = _resultado("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If _resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _resultado("Vl_Credito") IsNot DBNull.Value Then
                        .VlCredito = _resultado("Vl_Credito")
                    Else
                        .VlCredito = Nothing
                    End If
                    If _resultado("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = _resultado("Vl_Debito")
                    Else
                        .VlDebito = Nothing
                    End If
                    If _resultado("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = _resultado("Vl_SaldoFinal")
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If _resultado("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = _resultado("Vl_SaldoInicial")
                    Else
                        .VlSaldoInicial = Nothing
                    End If

                    If _resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _resultado("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                _lista.Add(_SaldoDiarioContaGerencialBO)

            End While

        Catch ex As Exception

            ' Catching and rethrowing passes every failure on to the caller while the Finally
            ' block still runs, closing the connection and then the reader.
            Throw ex
        Finally

            BDados.FecharConexao()

            If _resultado IsNot Nothing Then
                _resultado.Close()
            End If

        End Try

        ' When no row matches, the result is an empty list, not Nothing.
        Return _lista

    End Function

    ''' <summary>
    ''' Looks up at most one record and returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As Date) As SaldoDiarioContaGerencialBO
        ' Rejects the call only when all three keys are empty. For an Int32, Nothing compares as
        ' 0, and for a Date it compares as Date.MinValue. So account 5 with user 0 and an unset
        ' date passes the guard, while 0, 0 and an unset date throws before any connection is
        ' opened.
        If CdContaGerencial = Nothing And CdPessoaUsuaria = Nothing And DtLancamento = Nothing Then
            Throw New Exception("Erro na consulta da SaldoDiarioContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim _DAL As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL
        Dim _reader As Common.DbDataReader
        Dim _SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO = Nothing

        Try

            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _DAL._obter(BDados, CdContaGerencial, CdPessoaUsuaria, DtLancamento)

            ' Only the first row is read, and any further rows the DAL returns are ignored.
            If _reader.Read Then
                _SaldoDiarioContaGerencialBO = New SaldoDiarioContaGerencialBO(BDados)
                With _SaldoDiarioContaGerencialBO
                    If _reader("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = _reader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _reader("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = _reader("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader("Vl_Credito") IsNot DBNull.Value Then
                        .VlCredito = _reader("Vl_Credito")
                    Else
                        .VlCredito = Nothing
                    End If
                    If _reader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = _reader("Vl_Debito")
                    Else
                        .VlDebito = Nothing
                    End If
                    If _reader("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = _reader("Vl_SaldoFinal")
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If _reader("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = _reader("Vl_SaldoInicial")
                    Else
                        .VlSaldoInicial = Nothing
                    End If

                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception

            ' Rethrown so the caller sees the original failure, with the connection and reader
            ' still closed by Finally.
            Throw ex

        Finally

            BDados.FecharConexao()

            If _reader IsNot Nothing Then
                _reader.Close()
            End If

        End Try

        ' Nothing when the reader had no row.
        Return _SaldoDiarioContaGerencialBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes BDados. The connection state is
    ''' whatever the caller left it in, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaGerencial As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamento As Date = Nothing) As Generic.List(Of SaldoDiarioContaGerencialBO)
        Dim _DAL As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL
        Dim _resultado As Common.DbDataReader = Nothing
        Dim _SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO
        Dim _lista As New Generic.List(Of SaldoDiarioContaGerencialBO)

        Try

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' BDados is passed as is, so this query runs on the caller's connection.
            _resultado = _DAL._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, DtLancamento)

            While _resultado.Read
                _SaldoDiarioContaGerencialBO = New SaldoDiarioContaGerencialBO(BDados)
                With _SaldoDiarioContaGerencialBO
                    If _resultado("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = _resultado("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If _resultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _resultado("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _resultado("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = _resultado("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If _resultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _resultado("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _resultado("Vl_Credito") IsNot DBNull.Value Then
                        .VlCredito = _resultado("Vl_Credito")
                    Else
                        .VlCredito = Nothing
                    End If
                    If _resultado("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = _resultado("Vl_Debito")
                    Else
                        .VlDebito = Nothing
                    End If
                    If _resultado("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = _resultado("Vl_SaldoFinal")
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If _resultado("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = _resultado("Vl_SaldoInicial")
                    Else
                        .VlSaldoInicial = Nothing
                    End If

                    If _resultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _resultado("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                _lista.Add(_SaldoDiarioContaGerencialBO)

            End While

        Catch ex As Exception

            Throw ex
        Finally

            If _resultado IsNot Nothing Then
                _resultado.Close()
            End If

        End Try

        Return _lista

    End Function

    ''' <summary>
    ''' Same guard and single-row mapping as Obter, but without opening or closing BDados. The
    ''' caller decides the connection state, and only the reader is closed.
    ''' </summary>
    Friend Function _obter(ByRef CdContaGerencial As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DtLancamento As Date) As SaldoDiarioContaGerencialBO
        If CdContaGerencial = Nothing And CdPessoaUsuaria = Nothing And DtLancamento = Nothing Then
            Throw New Exception("Erro na consulta da SaldoDiarioContaGerencial, não foi informado o código para pesquisa")
        End If

        Dim _DAL As ISaldoDiarioContaGerencialDAL = FabricaDeDados.FabricarSaldoDiarioContaGerencialDAL
        Dim _reader As Common.DbDataReader
        Dim _SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO = Nothing

        Try

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on whatever state BDados is in when called, since nothing here opens it.
            _reader = _DAL._obter(BDados, CdContaGerencial, CdPessoaUsuaria, DtLancamento)

            If _reader.Read Then
                _SaldoDiarioContaGerencialBO = New SaldoDiarioContaGerencialBO(BDados)
                With _SaldoDiarioContaGerencialBO
                    If _reader("Cd_ContaGerencial") IsNot DBNull.Value Then
                        .CdContaGerencial = _reader("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = Nothing
                    End If
                    If _reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = _reader("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If _reader("Dt_Lancamento") IsNot DBNull.Value Then
                        .DtLancamento = _reader("Dt_Lancamento")
                    Else
                        .DtLancamento = Nothing
                    End If
                    If _reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = _reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If
                    If _reader("Vl_Credito") IsNot DBNull.Value Then
                        .VlCredito = _reader("Vl_Credito")
                    Else
                        .VlCredito = Nothing
                    End If
                    If _reader("Vl_Debito") IsNot DBNull.Value Then
                        .VlDebito = _reader("Vl_Debito")
                    Else
                        .VlDebito = Nothing
                    End If
                    If _reader("Vl_SaldoFinal") IsNot DBNull.Value Then
                        .VlSaldoFinal = _reader("Vl_SaldoFinal")
                    Else
                        .VlSaldoFinal = Nothing
                    End If
                    If _reader("Vl_SaldoInicial") IsNot DBNull.Value Then
                        .VlSaldoInicial = _reader("Vl_SaldoInicial")
                    Else
                        .VlSaldoInicial = Nothing
                    End If

                    If _reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = _reader("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception

            Throw ex

        Finally

            If _reader IsNot Nothing Then
                _reader.Close()
            End If

        End Try

        Return _SaldoDiarioContaGerencialBO


    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Saves a batch as one unit: either every changed record is saved or, if any save throws, none
    ''' of them are.
    ''' </summary>
    Public Sub Salvar(ByRef SaldoDiarioContaGerencialBO As List(Of SaldoDiarioContaGerencialBO))

        Try
            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check runs on a connection opened outside any transaction. That
            ' connection is closed here so it can be reopened once the new scope is ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller may have,
            ' so a rollback in the caller does not undo this save.
            Using Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _SaldoDiarioContaGerencialBO In SaldoDiarioContaGerencialBO
                    ' Records whose FoiAtualizado is false are skipped, so an unchanged record
                    ' costs no database call.
                    If _SaldoDiarioContaGerencialBO.FoiAtualizado Then
                        ' Binds each record to this connection before it saves itself, because
                        ' _salvar works through the record's own BDados.
                        _SaldoDiarioContaGerencialBO.DefinirBDados(BDados)
                        _SaldoDiarioContaGerencialBO._salvar()
                    End If

                Next

                ' Reached only after every save succeeded. An exception jumps past it, and
                ' disposing the scope without Complete rolls back the whole batch.
                Trans.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            ' Runs after the scope has been disposed, closing whichever connection is still open
            ' on success or failure.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this saves the record whether or not FoiAtualizado is set. It uses
    ''' the same close, reopen and RequiresNew sequence, so the single save is its own transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO)

        Try
            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                SaldoDiarioContaGerencialBO.DefinirBDados(BDados)
                ' Any exception here skips Trans.Complete, so the scope rolls back when the Using
                ' block ends.
                SaldoDiarioContaGerencialBO._salvar()

                Trans.Complete()
            End Using


        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Incluir"
    ''' <summary>
    ''' Creates an empty record bound to BDados after checking the "Alterar" key, not "Incluir". The
    ''' Finally closes the connection even though the Return sits inside the Try, so the caller gets
    ''' the record with its connection closed.
    ''' </summary>
    Public Function Novo() As SaldoDiarioContaGerencialBO

        Try

            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New SaldoDiarioContaGerencialBO(BDados)

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

    ''' <summary>
    ''' Inserts one record on the connection opened here, with no TransactionScope around it. It
    ''' returns the Int32 that the record's _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef SaldoDiarioContaGerencial As SaldoDiarioContaGerencialBO) As Int32

        Try

            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The record must be bound to this connection first, because _incluir uses the
            ' record's own BDados.
            SaldoDiarioContaGerencial.DefinirBDados(BDados)
            Return SaldoDiarioContaGerencial._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Updates one record directly on the connection opened here, with no TransactionScope, so the
    ''' update is not tied to any other change made in this class.
    ''' </summary>
    Public Sub Alterar(ByRef SaldoDiarioContaGerencial As SaldoDiarioContaGerencialBO)

        Try

            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Binds the record to this connection before it updates itself.
            SaldoDiarioContaGerencial.DefinirBDados(BDados)
            SaldoDiarioContaGerencial._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, inside one new transaction.
    ''' A failure on any item rolls back the deletes already done.
    ''' </summary>
    Public Sub Excluir(ByRef SaldoDiarioContaGerencialBO As List(Of SaldoDiarioContaGerencialBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Closed after the permission check and reopened inside the scope, in the same way as
            ' Salvar.
            BDados.FecharConexao()

            Using Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                For Each _SaldoDiarioContaGerencialBO In SaldoDiarioContaGerencialBO
                    _SaldoDiarioContaGerencialBO.DefinirBDados(BDados)
                    _SaldoDiarioContaGerencialBO._excluir()
                Next

                ' Reached only when every delete succeeded. Without it, disposing the scope undoes
                ' the batch.
                Trans.Complete()
            End Using


        Catch ex As Exception

            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one record in its own RequiresNew transaction, independent of any transaction the
    ''' caller holds.
    ''' </summary>
    Public Sub Excluir(ByRef SaldoDiarioContaGerencialBO As SaldoDiarioContaGerencialBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            'Verifica se o usuário possui acesso a fazer essa operação
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                SaldoDiarioContaGerencialBO.DefinirBDados(BDados)
                ' An exception here skips Trans.Complete and the delete is rolled back.
                SaldoDiarioContaGerencialBO._excluir()

                Trans.Complete()
            End Using

        Catch ex As Exception

            Throw ex
        Finally

            ' Closes the connection that was reopened inside the scope, on both success and
            ' failure.
            BDados.FecharConexao()

        End Try

    End Sub

#End Region

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Verifica se o usuário possui acesso para realizar uma determinada operação
    ''' </summary>
    ''' <param name="dsMetodo">Método que está sendo acessado</param>
    ''' <returns>Boolean</returns>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        ' Starts false, but every matched key sets it to true, so this function never returns
        ' false: it either returns true or throws.
        Dim _permitido As Boolean = False
        ' Loads the user for usuarioVO through BDados, so the connection must be usable when this
        ' runs. That is why each public method calls AbrirConexao first.
        Dim _usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        'Verifica se possui permissão

        Select Case dsMetodo
            Case "Consultar"
                _permitido = True
            Case "Incluir"
                _permitido = True
            Case "Alterar"
                _permitido = True
            Case "Excluir"
                _permitido = True
            Case "Imprimir"
                _permitido = True
            Case Else
                ' Any key outside the five listed throws instead of returning false. A misspelled
                ' key such as "Consulta" therefore surfaces as this ErroGenericoException, with
                ' the key placed in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _permitido

    End Function

#End Region

End Class
