' Business-layer access to rows that link Cd_Abastecimento, Cd_AcumuloFidelidadeAdministradora and
' Cd_PessoaUsuaria, each row carrying a No_CheckSum. Public methods open the shared BancoDeDados
' connection, run _acessoPermitido, call a DAL interface built by FabricaDeDados, and close the
' connection in a Finally block. Reads map each DbDataReader row into an
' AcumuloFidelidadeAdministradoraAbastecimentoBO bound to the same BancoDeDados. Writes rebind
' each BO through DefinirBDados and then call the BO's own _salvar, _incluir, _alterar or
' _excluir. The Friend _consultar and _obter neither open nor close the connection, so they need a
' connection a caller already opened. Batch saves and deletes, and the single-item Salvar and
' Excluir, each run inside a new TransactionScope.
Imports System.Transactions

Public Class AcumuloFidelidadeAdministradoraAbastecimentoBP

    ''' <summary>
    ''' Connection wrapper used by every method and handed to each BO this class creates or saves.
    ''' It is set only in a constructor and never reassigned afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' The parameterless constructor always throws, so callers must use an overload that supplies
    ''' either the module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AcumuloFidelidadeAdministradoraAbastecimentoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the same module as each listed enumerator value. A module not
    ''' covered by the Select Case leaves _BDados as Nothing. Both parameters are ByRef but neither
    ''' is reassigned here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorPosSitef
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPosSitef)
            Case Comum.Enumerador.ModuloSistema.BP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BP)
            Case Comum.Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE)
            Case Comum.Enumerador.ModuloSistema.MDFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE)
            Case Comum.Enumerador.ModuloSistema.WebBP
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebBP)
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE)
            Case Comum.Enumerador.ModuloSistema.NFC
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFC)
            Case Comum.Enumerador.ModuloSistema.NFSE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSE)
            Case Comum.Enumerador.ModuloSistema.EFD
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EFD)
            Case Comum.Enumerador.ModuloSistema.MTR
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MTR)
            Case Comum.Enumerador.ModuloSistema.DSI
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DSI)
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a caller's BancoDeDados instead of creating one, so this object works on that
    ''' caller's connection. The Friend _consultar and _obter depend on this, because they never
    ''' open a connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        _BDados = BDados
        _usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoAcumuloFidelidadeAdministradoraAbastecimento(ByVal DsAndamento As String)


    ''' <summary>
    ''' Each optional code defaults to 0 and goes to the DAL's _consultar unchanged, and the DAL
    ''' decides how a 0 filters. Every returned row becomes a new BO. An empty result gives an empty
    ''' list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO)

        Dim AcumuloFidelidadeAdministradoraAbastecimentoDAL As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim ReaderAcumuloFidelidadeAdministradoraAbastecimento As Data.Common.DbDataReader = Nothing
        Dim AcumuloFidelidadeAdministradoraAbastecimentoListBO As New Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO)
        Try

            ' The connection is opened before the permission check, because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ReaderAcumuloFidelidadeAdministradoraAbastecimento = AcumuloFidelidadeAdministradoraAbastecimentoDAL._consultar(BDados, CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
            While ReaderAcumuloFidelidadeAdministradoraAbastecimento.Read()
                Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)

                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    ' A DBNull column sets the property to Nothing, which is the property type's
                    ' default value. For an Integer code that is 0, so a null Cd_Abastecimento
                    ' comes back the same as code 0.
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Else .CdAbastecimento = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Else .CdAcumuloFidelidadeAdministradora = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Else .NoCheckSum = Nothing
                End With

                AcumuloFidelidadeAdministradoraAbastecimentoListBO.Add(AcumuloFidelidadeAdministradoraAbastecimentoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally runs on success and on rethrow alike, so FecharConexao is called even
            ' when AbrirConexao, the permission check or the DAL throws. The reader is closed
            ' after the connection.
            BDados.FecharConexao()
            If ReaderAcumuloFidelidadeAdministradoraAbastecimento IsNot Nothing Then ReaderAcumuloFidelidadeAdministradoraAbastecimento.Close()
        End Try
        Return AcumuloFidelidadeAdministradoraAbastecimentoListBO
    End Function
    ''' <summary>
    ''' Fails fast when all three codes are 0, because Nothing compares equal to 0 for Integer. For
    ''' example, (0, 0, 0) throws, while (0, 15, 0) reaches the DAL. Only the first row is mapped,
    ''' and Nothing is returned when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As AcumuloFidelidadeAdministradoraAbastecimentoBO

        If (CdAbastecimento = Nothing And CdAcumuloFidelidadeAdministradora = Nothing And CdPessoaUsuaria = Nothing) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")

        Dim AcumuloFidelidadeAdministradoraAbastecimentoDAL As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        ' This local has no initializer, but VB still starts it as Nothing, and the Finally's
        ' IsNot Nothing test relies on that when an exception occurs before the DAL call.
        Dim ReaderAcumuloFidelidadeAdministradoraAbastecimento As Data.Common.DbDataReader
        Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO = Nothing
        Try

            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ReaderAcumuloFidelidadeAdministradoraAbastecimento = AcumuloFidelidadeAdministradoraAbastecimentoDAL._obter(BDados, CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
            If ReaderAcumuloFidelidadeAdministradoraAbastecimento.Read() Then
                AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)
                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Else .CdAbastecimento = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Else .CdAcumuloFidelidadeAdministradora = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If ReaderAcumuloFidelidadeAdministradoraAbastecimento IsNot Nothing Then ReaderAcumuloFidelidadeAdministradoraAbastecimento.Close()
        End Try
        Return AcumuloFidelidadeAdministradoraAbastecimentoBO
    End Function

    ''' <summary>
    ''' Same filtering and mapping as Consultar, but BDados is neither opened nor closed here, so
    ''' the caller must already hold an open connection. Only the reader is closed in the Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAbastecimento As Integer = 0, Optional ByVal CdAcumuloFidelidadeAdministradora As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO)

        Dim AcumuloFidelidadeAdministradoraAbastecimentoDAL As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim ReaderAcumuloFidelidadeAdministradoraAbastecimento As Data.Common.DbDataReader = Nothing
        Dim AcumuloFidelidadeAdministradoraAbastecimentoListBO As New Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO)
        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ReaderAcumuloFidelidadeAdministradoraAbastecimento = AcumuloFidelidadeAdministradoraAbastecimentoDAL._consultar(BDados, CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
            While ReaderAcumuloFidelidadeAdministradoraAbastecimento.Read()
                Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)

                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Else .CdAbastecimento = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Else .CdAcumuloFidelidadeAdministradora = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Else .NoCheckSum = Nothing
                End With

                AcumuloFidelidadeAdministradoraAbastecimentoListBO.Add(AcumuloFidelidadeAdministradoraAbastecimentoBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally

            If ReaderAcumuloFidelidadeAdministradoraAbastecimento IsNot Nothing Then ReaderAcumuloFidelidadeAdministradoraAbastecimento.Close()
        End Try

        Return AcumuloFidelidadeAdministradoraAbastecimentoListBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same all-zero guard and single-row mapping. It runs on
    ''' a connection the caller has already opened, and only the reader is closed here.
    ''' </summary>
    Friend Function _obter(ByRef CdAbastecimento As Integer, ByRef CdAcumuloFidelidadeAdministradora As Integer, ByRef CdPessoaUsuaria As Integer) As AcumuloFidelidadeAdministradoraAbastecimentoBO

        If (CdAbastecimento = Nothing And CdAcumuloFidelidadeAdministradora = Nothing And CdPessoaUsuaria = Nothing) Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")

        Dim AcumuloFidelidadeAdministradoraAbastecimentoDAL As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Dim ReaderAcumuloFidelidadeAdministradoraAbastecimento As Data.Common.DbDataReader
        Dim AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO = Nothing
        Try

            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ReaderAcumuloFidelidadeAdministradoraAbastecimento = AcumuloFidelidadeAdministradoraAbastecimentoDAL._obter(BDados, CdAbastecimento, CdAcumuloFidelidadeAdministradora, CdPessoaUsuaria)
            If ReaderAcumuloFidelidadeAdministradoraAbastecimento.Read() Then
                AcumuloFidelidadeAdministradoraAbastecimentoBO = New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)
                With AcumuloFidelidadeAdministradoraAbastecimentoBO
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Is DBNull.Value Then .CdAbastecimento = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_Abastecimento") Else .CdAbastecimento = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Is DBNull.Value Then .CdAcumuloFidelidadeAdministradora = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_AcumuloFidelidadeAdministradora") Else .CdAcumuloFidelidadeAdministradora = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = ReaderAcumuloFidelidadeAdministradoraAbastecimento("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If Not ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Is DBNull.Value Then .NoCheckSum = ReaderAcumuloFidelidadeAdministradoraAbastecimento("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If ReaderAcumuloFidelidadeAdministradoraAbastecimento IsNot Nothing Then ReaderAcumuloFidelidadeAdministradoraAbastecimento.Close()
        End Try
        Return AcumuloFidelidadeAdministradoraAbastecimentoBO
    End Function

    ''' <summary>
    ''' Saves, in one transaction, only the items whose FoiAtualizado is True; unchanged items are
    ''' skipped. An empty list just opens and completes an empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO))
        Try
            ' The permission check uses its own short-lived connection, closed before the scope
            ' starts, so the connection used for saving is opened inside the TransactionScope.
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller is already inside one.
            ' Complete is reached only if every _salvar returns. If one throws, the scope is
            ' disposed without Complete, and work enlisted in it is rolled back, including saves
            ' from earlier iterations.
            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AcumuloFidelidadeAdministradoraAbastecimento As AcumuloFidelidadeAdministradoraAbastecimentoBO In AcumuloFidelidadeAdministradoraAbastecimentoBO
                    If AcumuloFidelidadeAdministradoraAbastecimento.FoiAtualizado Then
                        ' Rebinding makes _salvar run on the connection opened inside this scope
                        ' rather than on whatever BancoDeDados the BO was created with.
                        AcumuloFidelidadeAdministradoraAbastecimento.DefinirBDados(BDados)
                        AcumuloFidelidadeAdministradoraAbastecimento._salvar()
                    End If
                Next
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, closing the connection whether
            ' the transaction completed or not.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item variant. It saves unconditionally, without testing FoiAtualizado, inside its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AcumuloFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraAbastecimentoBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check. The returned BO is bound to BDados,
    ''' but the Finally closes the connection before the caller receives it.
    ''' </summary>
    Public Function Novo() As AcumuloFidelidadeAdministradoraAbastecimentoBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New AcumuloFidelidadeAdministradoraAbastecimentoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever integer the BO's _incluir produces. Unlike Salvar, it runs directly on the
    ''' connection opened here, with no TransactionScope.
    ''' </summary>
    Public Function Incluir(ByRef AcumuloFidelidadeAdministradoraAbastecimento As AcumuloFidelidadeAdministradoraAbastecimentoBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            AcumuloFidelidadeAdministradoraAbastecimento.DefinirBDados(BDados)
            Return AcumuloFidelidadeAdministradoraAbastecimento._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as Incluir: permission check, rebind, then _alterar on this method's
    ''' connection, with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef AcumuloFidelidadeAdministradoraAbastecimento As AcumuloFidelidadeAdministradoraAbastecimentoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            AcumuloFidelidadeAdministradoraAbastecimento.DefinirBDados(BDados)
            AcumuloFidelidadeAdministradoraAbastecimento._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. If any _excluir throws, Complete is skipped, and the scope rolls back what was
    ''' enlisted.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As Generic.List(Of AcumuloFidelidadeAdministradoraAbastecimentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AcumuloFidelidadeAdministradoraAbastecimento As AcumuloFidelidadeAdministradoraAbastecimentoBO In AcumuloFidelidadeAdministradoraAbastecimentoBO
                    AcumuloFidelidadeAdministradoraAbastecimento.DefinirBDados(BDados)
                    AcumuloFidelidadeAdministradoraAbastecimento._excluir()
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
    ''' Single-item delete. It uses the same separate permission-check connection, followed by its
    ''' own new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef AcumuloFidelidadeAdministradoraAbastecimentoBO As AcumuloFidelidadeAdministradoraAbastecimentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AcumuloFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(BDados)
                AcumuloFidelidadeAdministradoraAbastecimentoBO._excluir()
                Transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each listed method name yields True. Any other name throws ErroGenericoException instead of
    ''' returning False; for example, "Imprimir" passes while "Consulta" throws. Callers have BDados
    ''' open before calling this, because the user is loaded through Contexto._obterUsuario with it.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim status As Boolean = False
        Dim usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                status = True
            Case "Incluir"
                status = True
            Case "Alterar"
                status = True
            Case "Excluir"
                status = True
            Case "Imprimir"
                status = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return status
    End Function

    ''' <summary>
    ''' Both codes must be nonzero, and this is checked before any connection opens; for example,
    ''' (7, 0) throws the CdAbastecimento message. No _acessoPermitido call is made here, and the
    ''' Boolean comes straight from the DAL's _verificarSeHouveAcumulo.
    ''' </summary>
    Public Function VerificarSeHouveAcumulo(ByVal CdPessoaUsuaria As Integer, ByVal CdAbastecimento As Integer) As Boolean
        If CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o CdPessoaUsuaria para pesquisa")
        If CdAbastecimento = Nothing Then Throw New Exception("Erro na consulta da AcumuloFidelidadeAdministradoraAbastecimento, não foi informado o CdAbastecimento para pesquisa")

        Dim HouveAcumuloBO As Boolean
        Dim AcumuloFidelidadeAdministradoraAbastecimentoDAL As IAcumuloFidelidadeAdministradoraAbastecimentoDAL = FabricaDeDados.FabricarAcumuloFidelidadeAdministradoraAbastecimentoDAL()
        Try
            BDados.AbrirConexao()

            HouveAcumuloBO = AcumuloFidelidadeAdministradoraAbastecimentoDAL._verificarSeHouveAcumulo(BDados, CdPessoaUsuaria, CdAbastecimento)

        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on both paths. HouveAcumuloBO is returned only when the DAL
            ' call succeeded, because any exception is rethrown before the Return.
            BDados.FecharConexao()

        End Try
        Return HouveAcumuloBO

    End Function
End Class
