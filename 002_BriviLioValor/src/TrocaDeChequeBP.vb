' Loads, saves, inserts, alters and deletes cheque-exchange records (TrocaDeChequeBO) by pairing a
' BancoDeDados connection with a data-access object obtained from FabricaDeDados. The public
' methods open the connection, check the requested action with _acessoPermitido, do the work and
' close the connection in a Finally block. The Friend _consultar and _obter do not open or close
' anything, so they rely on a connection the caller has already opened. Batch saves and deletes
' close the connection after the permission check and reopen it inside a RequiresNew
' TransactionScope, so that a whole list succeeds or fails as one unit.
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>
''' Every method works through the same _BDados instance, so the open and close calls here and the
''' BO calls made through DefinirBDados all act on one shared connection.
''' </summary>
Public Class TrocaDeChequeBP
    ''' <summary>
    ''' Set once by a constructor and never replaced, so every BO this class creates or saves is
    ''' bound to this connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Held only to be passed to Contexto._obterUsuario during each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so every instance must be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TrocaDeChequeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module value builds a BancoDeDados for that same module with an empty second
    ''' argument. A module value with no Case here leaves _BDados as Nothing, and the first
    ''' AbrirConexao call would then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BancoDeDados
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BancoDeDados, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.Retaguarda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Retaguarda, "")
            Case Comum.Enumerador.ModuloSistema.ServicosGerais
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ServicosGerais, "")
            Case Comum.Enumerador.ModuloSistema.ConexaoCaixa
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ConexaoCaixa, "")
            Case Comum.Enumerador.ModuloSistema.AplicacaoWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicacaoWeb, "")
            Case Comum.Enumerador.ModuloSistema.Web_Ponto_De_Venda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web_Ponto_De_Venda, "")
            Case Comum.Enumerador.ModuloSistema.Web_Account
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Web_Account, "")
            Case Comum.Enumerador.ModuloSistema.AplicativoAccount
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoAccount, "")
            Case Comum.Enumerador.ModuloSistema.AplicativoUpdateManager
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoUpdateManager, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets other classes in the assembly share their own BancoDeDados, so that _consultar and
    ''' _obter can run on a connection that is already open.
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

    Public Event AndamentoTrocaDeCheque(ByVal DsAndamento As String)

    ''' <summary>
    ''' Both filters default to Nothing, which is 0 for Int32, and are passed to the DAL as they
    ''' are. Returns an empty list, not Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTrocaDeCheque As Int32 = Nothing) As List(Of TrocaDeChequeBO)

        Dim _iTrocaDeChequeDAL As ITrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL
        Dim _oDataReader As Common.DbDataReader = Nothing
        Dim _oTrocaDeChequeBO As TrocaDeChequeBO
        Dim _oColTrocaDeChequeBO As New List(Of TrocaDeChequeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the DAL and is owned by this method, which closes it in the
            ' Finally block.
            _oDataReader = _iTrocaDeChequeDAL._consultar(BDados, CdPessoaUsuaria, CdTrocaDeCheque)

            With _oDataReader
                ' Each row becomes a new TrocaDeChequeBO bound to BDados, so objects returned from
                ' here can later be saved without a call to DefinirBDados.
                Do While .Read
                    _oTrocaDeChequeBO = New TrocaDeChequeBO(BDados)

                    With _oTrocaDeChequeBO
                        ' Each column is checked for DBNull before it is assigned, because
                        ' assigning DBNull to a typed property would throw; a null column leaves
                        ' the property at its type default instead.
                        If Not _oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                            .CdPessoaUsuaria = _oDataReader.Item("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not _oDataReader.Item("Cd_TrocaDeCheque") Is DBNull.Value Then
                            .CdTrocaDeCheque = _oDataReader.Item("Cd_TrocaDeCheque")
                        Else
                            .CdTrocaDeCheque = Nothing
                        End If
                        If Not _oDataReader.Item("Dt_TrocaDeCheque") Is DBNull.Value Then
                            .DtTrocaDeCheque = _oDataReader.Item("Dt_TrocaDeCheque")
                        Else
                            .DtTrocaDeCheque = Nothing
                        End If
                        If Not _oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = _oDataReader.Item("Ic_Sincronizado")
                        Else
                            ' A null Ic_Sincronizado becomes String.Empty rather than Nothing, so
                            ' callers can compare it as a string without a null check.
                            .IcSincronizado = String.Empty
                        End If
                        If Not _oDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                            .NoLancamentoCaixaGeral = _oDataReader.Item("No_LancamentoCaixaGeral")
                        Else
                            .NoLancamentoCaixaGeral = Nothing
                        End If
                        If Not _oDataReader.Item("No_RecebimentoCheque") Is DBNull.Value Then
                            .NoRecebimentoCheque = _oDataReader.Item("No_RecebimentoCheque")
                        Else
                            .NoRecebimentoCheque = Nothing
                        End If
                        If Not _oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = _oDataReader.Item("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With

                    _oColTrocaDeChequeBO.Add(_oTrocaDeChequeBO)
                    ' The list already holds the reference; clearing the variable makes sure the
                    ' next row gets a fresh object.
                    _oTrocaDeChequeBO = Nothing
                Loop
            End With


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start is released
            ' even when the permission check or the mapping throws.
            BDados.FecharConexao()
            If Not _oDataReader Is Nothing Then
                _oDataReader.Close()
            End If
        End Try
        Return _oColTrocaDeChequeBO
    End Function

    ''' <summary>
    ''' Returns at most one record, built from the first row the DAL returns, or Nothing when no row
    ''' matches.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTrocaDeCheque As Int32) As TrocaDeChequeBO
        ' Both codes equal to 0 is treated as no key given and throws before any database work.
        ' For example, (0, 7) passes the check and searches by the exchange code alone, while (0,
        ' 0) throws.
        If CdPessoaUsuaria = Nothing And CdTrocaDeCheque = Nothing Then
            Throw New Exception("Erro na consulta da TrocaDeCheque, não foi informado o código para pesquisa")
        Else

            Dim _iTrocaDeChequeDAL As ITrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL
            Dim _oDataReader As Common.DbDataReader = Nothing
            Dim _oTrocaDeChequeBO As TrocaDeChequeBO = Nothing
            Try
                BDados.AbrirConexao()

                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If

                ' Any further rows the DAL returns are ignored, because only one Read is done
                ' below.
                _oDataReader = _iTrocaDeChequeDAL._obter(BDados, CdPessoaUsuaria, CdTrocaDeCheque)

                With _oDataReader
                    ' When Read is False, _oTrocaDeChequeBO keeps the Nothing it was initialised
                    ' with and is returned as is.
                    If .Read Then
                        _oTrocaDeChequeBO = New TrocaDeChequeBO(BDados)
                        With _oTrocaDeChequeBO
                            If Not _oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                                .CdPessoaUsuaria = _oDataReader.Item("Cd_PessoaUsuaria")
                            Else
                                .CdPessoaUsuaria = Nothing
                            End If
                            If Not _oDataReader.Item("Cd_TrocaDeCheque") Is DBNull.Value Then
                                .CdTrocaDeCheque = _oDataReader.Item("Cd_TrocaDeCheque")
                            Else
                                .CdTrocaDeCheque = Nothing
                            End If
                            If Not _oDataReader.Item("Dt_TrocaDeCheque") Is DBNull.Value Then
                                .DtTrocaDeCheque = _oDataReader.Item("Dt_TrocaDeCheque")
                            Else
                                .DtTrocaDeCheque = Nothing
                            End If
                            If Not _oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                                .IcSincronizado = _oDataReader.Item("Ic_Sincronizado")
                            Else
                                .IcSincronizado = String.Empty
                            End If
                            If Not _oDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                                .NoLancamentoCaixaGeral = _oDataReader.Item("No_LancamentoCaixaGeral")
                            Else
                                .NoLancamentoCaixaGeral = Nothing
                            End If
                            If Not _oDataReader.Item("No_RecebimentoCheque") Is DBNull.Value Then
                                .NoRecebimentoCheque = _oDataReader.Item("No_RecebimentoCheque")
                            Else
                                .NoRecebimentoCheque = Nothing
                            End If
                            If Not _oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                                .NoCheckSum = _oDataReader.Item("No_CheckSum")
                            Else
                                .NoCheckSum = Nothing
                            End If

                        End With
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                BDados.FecharConexao()
                If Not _oDataReader Is Nothing Then
                    _oDataReader.Close()
                End If
            End Try
            Return _oTrocaDeChequeBO
        End If
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must have
    ''' opened the connection, for example through the Friend constructor with a shared
    ''' BancoDeDados, and stays responsible for closing it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdTrocaDeCheque As Int32 = Nothing) As List(Of TrocaDeChequeBO)

        Dim _iTrocaDeChequeDAL As ITrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL
        Dim _oDataReader As Common.DbDataReader = Nothing
        Dim _oTrocaDeChequeBO As TrocaDeChequeBO
        Dim _oColTrocaDeChequeBO As New List(Of TrocaDeChequeBO)
        Try

            ' The permission check still runs, and it loads the user through the caller's open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _oDataReader = _iTrocaDeChequeDAL._consultar(BDados, CdPessoaUsuaria, CdTrocaDeCheque)

            With _oDataReader
                Do While .Read
                    _oTrocaDeChequeBO = New TrocaDeChequeBO(BDados)

                    With _oTrocaDeChequeBO
                        If Not _oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                            .CdPessoaUsuaria = _oDataReader.Item("Cd_PessoaUsuaria")
                        Else
                            .CdPessoaUsuaria = Nothing
                        End If
                        If Not _oDataReader.Item("Cd_TrocaDeCheque") Is DBNull.Value Then
                            .CdTrocaDeCheque = _oDataReader.Item("Cd_TrocaDeCheque")
                        Else
                            .CdTrocaDeCheque = Nothing
                        End If
                        If Not _oDataReader.Item("Dt_TrocaDeCheque") Is DBNull.Value Then
                            .DtTrocaDeCheque = _oDataReader.Item("Dt_TrocaDeCheque")
                        Else
                            .DtTrocaDeCheque = Nothing
                        End If
                        If Not _oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                            .IcSincronizado = _oDataReader.Item("Ic_Sincronizado")
                        Else
                            .IcSincronizado = String.Empty
                        End If
                        If Not _oDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                            .NoLancamentoCaixaGeral = _oDataReader.Item("No_LancamentoCaixaGeral")
                        Else
                            .NoLancamentoCaixaGeral = Nothing
                        End If
                        If Not _oDataReader.Item("No_RecebimentoCheque") Is DBNull.Value Then
                            .NoRecebimentoCheque = _oDataReader.Item("No_RecebimentoCheque")
                        Else
                            .NoRecebimentoCheque = Nothing
                        End If
                        If Not _oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                            .NoCheckSum = _oDataReader.Item("No_CheckSum")
                        Else
                            .NoCheckSum = Nothing
                        End If

                    End With

                    _oColTrocaDeChequeBO.Add(_oTrocaDeChequeBO)
                    _oTrocaDeChequeBO = Nothing
                Loop
            End With


        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If Not _oDataReader Is Nothing Then
                _oDataReader.Close()
            End If
        End Try
        Return _oColTrocaDeChequeBO
    End Function

    ''' <summary>
    ''' Single-record form of _consultar: it has the same 0-and-0 guard as Obter and the same rule
    ''' that the caller opens and closes the connection.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdTrocaDeCheque As Int32) As TrocaDeChequeBO
        If CdPessoaUsuaria = Nothing And CdTrocaDeCheque = Nothing Then
            Throw New Exception("Erro na consulta da TrocaDeCheque, não foi informado o código para pesquisa")
        Else

            Dim _iTrocaDeChequeDAL As ITrocaDeChequeDAL = FabricaDeDados.FabricarTrocaDeChequeDAL
            Dim _oDataReader As Common.DbDataReader = Nothing
            Dim _oTrocaDeChequeBO As TrocaDeChequeBO = Nothing
            Try
                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If

                _oDataReader = _iTrocaDeChequeDAL._obter(BDados, CdPessoaUsuaria, CdTrocaDeCheque)

                With _oDataReader
                    If .Read Then
                        _oTrocaDeChequeBO = New TrocaDeChequeBO(BDados)
                        With _oTrocaDeChequeBO
                            If Not _oDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                                .CdPessoaUsuaria = _oDataReader.Item("Cd_PessoaUsuaria")
                            Else
                                .CdPessoaUsuaria = Nothing
                            End If
                            If Not _oDataReader.Item("Cd_TrocaDeCheque") Is DBNull.Value Then
                                .CdTrocaDeCheque = _oDataReader.Item("Cd_TrocaDeCheque")
                            Else
                                .CdTrocaDeCheque = Nothing
                            End If
                            If Not _oDataReader.Item("Dt_TrocaDeCheque") Is DBNull.Value Then
                                .DtTrocaDeCheque = _oDataReader.Item("Dt_TrocaDeCheque")
                            Else
                                .DtTrocaDeCheque = Nothing
                            End If
                            If Not _oDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                                .IcSincronizado = _oDataReader.Item("Ic_Sincronizado")
                            Else
                                .IcSincronizado = String.Empty
                            End If
                            If Not _oDataReader.Item("No_LancamentoCaixaGeral") Is DBNull.Value Then
                                .NoLancamentoCaixaGeral = _oDataReader.Item("No_LancamentoCaixaGeral")
                            Else
                                .NoLancamentoCaixaGeral = Nothing
                            End If
                            If Not _oDataReader.Item("No_RecebimentoCheque") Is DBNull.Value Then
                                .NoRecebimentoCheque = _oDataReader.Item("No_RecebimentoCheque")
                            Else
                                .NoRecebimentoCheque = Nothing
                            End If
                            If Not _oDataReader.Item("No_CheckSum") Is DBNull.Value Then
                                .NoCheckSum = _oDataReader.Item("No_CheckSum")
                            Else
                                .NoCheckSum = Nothing
                            End If

                        End With
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not _oDataReader Is Nothing Then
                    _oDataReader.Close()
                End If
            End Try
            Return _oTrocaDeChequeBO
        End If
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True, all inside one new transaction, so a
    ''' failure on any item stops the loop before Complete and nothing from this call is committed.
    ''' </summary>
    Public Sub Salvar(ByRef TrocaDeChequeBO As List(Of TrocaDeChequeBO))
        Try
            ' Opened only for the permission check, then closed again before the transaction scope
            ' is created.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one, so this batch commits or rolls back independently of the caller's work.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope, so it is opened while the new
                ' transaction is the ambient one.
                BDados.AbrirConexao()
                For Each oTrocaDeChequeBO As TrocaDeChequeBO In TrocaDeChequeBO
                    ' Unchanged items are skipped; an empty list or a list with no changed items
                    ' still completes the scope with no writes.
                    If oTrocaDeChequeBO.FoiAtualizado Then
                        ' Rebinds each item to this instance's connection, so items created
                        ' elsewhere write through the transaction opened here.
                        oTrocaDeChequeBO.DefinirBDados(BDados)
                        oTrocaDeChequeBO._salvar()
                    End If
                Next
                ' Only reached when every save succeeded; if any save throws, the Using block
                ' disposes the scope without Complete and the transaction is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of the batch Salvar. It saves the item whether or not FoiAtualizado is set,
    ''' under its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef TrocaDeChequeBO As TrocaDeChequeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TrocaDeChequeBO.DefinirBDados(BDados)
                TrocaDeChequeBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Guarded by the Alterar permission, not Incluir. The connection is opened only for that check
    ''' and is closed in Finally after the new object has been built.
    ''' </summary>
    Public Function Novo() As TrocaDeChequeBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new object is bound to BDados, but the connection is closed by the time the
            ' caller receives it; Salvar, Incluir and Alterar call DefinirBDados again before any
            ' write.
            Return (New TrocaDeChequeBO(BDados))
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Int32 the BO's _incluir produces. Unlike Salvar and Excluir, no
    ''' TransactionScope is created here, so the insert runs on the connection exactly as it was
    ''' opened.
    ''' </summary>
    Public Function Incluir(ByRef TrocaDeCheque As TrocaDeChequeBO) As Int32
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TrocaDeCheque.DefinirBDados(BDados)

            ' The Finally block still runs after this Return, so the connection is closed once the
            ' insert has finished.
            Return TrocaDeCheque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alters one record on the shared connection with no TransactionScope of its own, guarded by
    ''' the Alterar permission.
    ''' </summary>
    Public Sub Alterar(ByRef TrocaDeCheque As TrocaDeChequeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TrocaDeCheque.DefinirBDados(BDados)

            TrocaDeCheque._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction; an exception on any item skips
    ''' Complete and rolls back the deletes already made in this call.
    ''' </summary>
    Public Sub Excluir(ByRef TrocaDeChequeBO As List(Of TrocaDeChequeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' The connection is closed after the check and reopened inside the scope, as in
            ' Salvar, so the deletes run while the new transaction is ambient.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each oTrocaDeChequeBO In TrocaDeChequeBO
                    oTrocaDeChequeBO.DefinirBDados(BDados)
                    ' No FoiAtualizado filter is applied here; every item in the list is deleted.
                    oTrocaDeChequeBO._excluir()
                Next
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one record inside its own RequiresNew transaction, following the same close, scope
    ''' and reopen order as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef TrocaDeChequeBO As TrocaDeChequeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TrocaDeChequeBO.DefinirBDados(BDados)
                TrocaDeChequeBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an action name to a yes or no answer. The five known names (Consultar, Incluir,
    ''' Alterar, Excluir, Imprimir) return True, and any other name throws rather than returning
    ''' False, so callers see the exception and never the False branch.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False
        ' Loads the user through BDados, which is why every public caller opens the connection
        ' before the check.
        Dim _oUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        'Verificando se o método solicitado existe
        Select Case dsMetodo
            ' The names are compared case-sensitively as plain strings, so "consultar" in lower
            ' case would fall through to Case Else and throw.
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                ' An unknown action name is reported as a missing permission for that name, with
                ' the name placed in the message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        ' Returns False only if a Case were added that leaves the flag unset; with the current
        ' cases the result is True or an exception.
        Return AcessoPermitido
    End Function


End Class
