''' <summary>
''' Serves as the business layer for card billing records, turning data-reader rows from an
''' IFaturamentoCartoesDAL into FaturamentoCartoesBO objects and passing BOs back for insert,
''' update, save and delete. Every operation first asks _acessoPermitido about an action name, and
''' all database work goes through one shared BancoDeDados held in _BDados, which is also handed to
''' each BO it creates or persists. Public methods open and close that connection themselves, while
''' the Friend _consultar and _obter expect a caller to have opened it already and leave it open.
''' Batch and single save and delete check permission on a short-lived connection, then reopen it
''' inside a RequiresNew TransactionScope so that all the BO writes commit or roll back together.
''' </summary>
Public Class FaturamentoCartoesBP
    ''' <summary>
    ''' Single database handle for the instance; every read, permission check and write here uses
    ''' it, and DefinirBDados passes it into BOs so they write through this same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' User identity passed, with BDados, to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    ''' <summary>
    ''' Event whose argument is a text description of progress.
    ''' </summary>
    Public Event AndamentoFaturamentoCartoes(DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built from a module value or from an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FaturamentoCartoesBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a new BancoDeDados built for that same module with an empty second
    ''' argument. A module value not listed here leaves _BDados as Nothing, so the first
    ''' AbrirConexao call on this instance would raise a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Portal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Portal, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Nutro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Nutro, "")
            Case Comum.Enumerador.ModuloSistema.LiberacaoRetorno
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.LiberacaoRetorno, "")
            Case Comum.Enumerador.ModuloSistema.QueroSinais
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.QueroSinais, "")
            Case Comum.Enumerador.ModuloSistema.OFX
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
            Case Comum.Enumerador.ModuloSistema.EMISSAONFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EMISSAONFE, "")
            Case Comum.Enumerador.ModuloSistema.EMISSAOCTE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EMISSAOCTE, "")
            Case Comum.Enumerador.ModuloSistema.eFinanc
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.eFinanc, "")
            Case Comum.Enumerador.ModuloSistema.EmissaoNFCe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EmissaoNFCe, "")
            Case Comum.Enumerador.ModuloSistema.Pagar
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pagar, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados built elsewhere instead of creating one, so
    ''' this instance shares whatever connection state that object has.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Opens the connection, checks "Consultar" permission and reads every row the DAL returns into
    ''' a new BO bound to BDados. Both filters default to 0, and what 0 means as a filter is decided
    ''' by the DAL. With no rows the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdContaAReceber As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As List(Of FaturamentoCartoesBO)
        Dim _FaturamentoCartoesDAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL()
        Dim _drFaturamentoCartoes As Common.DbDataReader = Nothing
        Dim _Retorno As New List(Of FaturamentoCartoesBO)
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _drFaturamentoCartoes = _FaturamentoCartoesDAL._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria)
            While _drFaturamentoCartoes.Read
                Dim _FaturamentoCartoesBO As New FaturamentoCartoesBO(Me.BDados)
                With _FaturamentoCartoesBO
                    ' Each column falls back to a default when it is DBNull: 0 for numbers, False
                    ' for the flag, String.Empty for text. For example, a row with Ds_Despesa null
                    ' and No_CheckSum 4521 gives DsDespesa "" and NoCheckSum 4521.
                    If Not _drFaturamentoCartoes.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = _drFaturamentoCartoes("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drFaturamentoCartoes("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drFaturamentoCartoes("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drFaturamentoCartoes.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = _drFaturamentoCartoes("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ds_Despesa") Is DBNull.Value Then
                        .DsDespesa = _drFaturamentoCartoes("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If Not _drFaturamentoCartoes.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drFaturamentoCartoes("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _Retorno.Add(_FaturamentoCartoesBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, including a failed permission check, closing
            ' the connection and then the reader if one was obtained.
            Me.BDados.FecharConexao()
            If Not _drFaturamentoCartoes Is Nothing Then _drFaturamentoCartoes.Close()
        End Try
        Return _Retorno
    End Function


    ''' <summary>
    ''' Requires at least one nonzero key; with both keys 0 it throws before any connection is
    ''' opened. For example, Obter(15, 0) goes on to the DAL, while Obter(0, 0) throws. It returns
    ''' Nothing when the DAL yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As FaturamentoCartoesBO
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da FaturamentoCartoes, não foi informado o código para pesquisa")
        Dim _FaturamentoCartoesDAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL()
        Dim _drFaturamentoCartoes As Common.DbDataReader = Nothing
        Dim _Retorno As FaturamentoCartoesBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _drFaturamentoCartoes = _FaturamentoCartoesDAL._obter(Me.BDados, CdContaAReceber, CdPessoaUsuaria)
            ' Only the first row is mapped; any further rows the reader holds are ignored.
            If _drFaturamentoCartoes.Read Then
                Dim _FaturamentoCartoesBO As New FaturamentoCartoesBO(Me.BDados)
                With _FaturamentoCartoesBO
                    If Not _drFaturamentoCartoes.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = _drFaturamentoCartoes("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drFaturamentoCartoes("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drFaturamentoCartoes("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drFaturamentoCartoes.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = _drFaturamentoCartoes("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ds_Despesa") Is DBNull.Value Then
                        .DsDespesa = _drFaturamentoCartoes("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If Not _drFaturamentoCartoes.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drFaturamentoCartoes("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ' Set only when a row was read, so the Nothing default stays for an empty result.
                _Retorno = _FaturamentoCartoesBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If Not _drFaturamentoCartoes Is Nothing Then _drFaturamentoCartoes.Close()
        End Try
        Return _Retorno
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection, so BDados must
    ''' already be open, for example inside a transaction run by the caller.
    ''' </summary>
    Friend Function _consultar(Optional CdContaAReceber As Integer = 0, Optional CdPessoaUsuaria As Integer = 0) As List(Of FaturamentoCartoesBO)
        Dim _FaturamentoCartoesDAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL()
        Dim _drFaturamentoCartoes As Common.DbDataReader = Nothing
        Dim _Retorno As New List(Of FaturamentoCartoesBO)
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _drFaturamentoCartoes = _FaturamentoCartoesDAL._consultar(Me.BDados, CdContaAReceber, CdPessoaUsuaria)
            While _drFaturamentoCartoes.Read
                Dim _FaturamentoCartoesBO As New FaturamentoCartoesBO(Me.BDados)
                With _FaturamentoCartoesBO
                    If Not _drFaturamentoCartoes.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = _drFaturamentoCartoes("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drFaturamentoCartoes("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drFaturamentoCartoes("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drFaturamentoCartoes.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = _drFaturamentoCartoes("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ds_Despesa") Is DBNull.Value Then
                        .DsDespesa = _drFaturamentoCartoes("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If Not _drFaturamentoCartoes.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drFaturamentoCartoes("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _Retorno.Add(_FaturamentoCartoesBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, so the connection is left open for the caller.
            If Not _drFaturamentoCartoes Is Nothing Then _drFaturamentoCartoes.Close()
        End Try
        Return _Retorno
    End Function


    ''' <summary>
    ''' Single-row variant of _consultar with the same preconditions: BDados already open, and at
    ''' least one key nonzero, checked before the DAL is created.
    ''' </summary>
    Friend Function _obter(ByRef CdContaAReceber As Integer, ByRef CdPessoaUsuaria As Integer) As FaturamentoCartoesBO
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da FaturamentoCartoes, não foi informado o código para pesquisa")
        Dim _FaturamentoCartoesDAL As IFaturamentoCartoesDAL = FabricaDeDados.FabricarFaturamentoCartoesDAL()
        Dim _drFaturamentoCartoes As Common.DbDataReader = Nothing
        Dim _Retorno As FaturamentoCartoesBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            _drFaturamentoCartoes = _FaturamentoCartoesDAL._obter(Me.BDados, CdContaAReceber, CdPessoaUsuaria)
            If _drFaturamentoCartoes.Read Then
                Dim _FaturamentoCartoesBO As New FaturamentoCartoesBO(Me.BDados)
                With _FaturamentoCartoesBO
                    If Not _drFaturamentoCartoes.Item("Cd_ContaAReceber") Is DBNull.Value Then
                        .CdContaAReceber = _drFaturamentoCartoes("Cd_ContaAReceber")
                    Else
                        .CdContaAReceber = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _drFaturamentoCartoes("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = _drFaturamentoCartoes("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not _drFaturamentoCartoes.Item("No_Despesa") Is DBNull.Value Then
                        .NoDespesa = _drFaturamentoCartoes("No_Despesa")
                    Else
                        .NoDespesa = 0
                    End If
                    If Not _drFaturamentoCartoes.Item("Ds_Despesa") Is DBNull.Value Then
                        .DsDespesa = _drFaturamentoCartoes("Ds_Despesa")
                    Else
                        .DsDespesa = String.Empty
                    End If
                    If Not _drFaturamentoCartoes.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _drFaturamentoCartoes("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _Retorno = _FaturamentoCartoesBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection stays open; only the reader is released.
            If Not _drFaturamentoCartoes Is Nothing Then _drFaturamentoCartoes.Close()
        End Try
        Return _Retorno
    End Function
    ''' <summary>
    ''' Saves a batch in one new transaction that is independent of any ambient one. Only items
    ''' whose FoiAtualizado is True are written; the rest are skipped. If any _salvar throws,
    ''' Complete is never reached and disposing the scope rolls back every item in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef FaturamentoCartoesBO As List(Of FaturamentoCartoesBO))
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closes the permission-check connection so it can be reopened inside the transaction
            ' scope below.
            Me.BDados.FecharConexao()
            Using escopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope, so the writes made by each BO through this connection
                ' run within the scope's transaction.
                Me.BDados.AbrirConexao()

                For Each _FaturamentoCartoes As FaturamentoCartoesBO In FaturamentoCartoesBO
                    If _FaturamentoCartoes.FoiAtualizado Then
                        ' Binds the BO to this instance's connection before it saves, so its write
                        ' goes through the connection opened inside the scope.
                        _FaturamentoCartoes.DefinirBDados(Me.BDados)
                        _FaturamentoCartoes._salvar()
                    End If
                Next
                ' Reached only after every selected item has saved; leaving the Using block
                ' without this call rolls the batch back.
                escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, and also after an early throw from the
            ' permission check while the first connection is still open.
            Me.BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Single-object save in its own RequiresNew transaction. Unlike the list overload, it calls
    ''' _salvar without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef FaturamentoCartoesBO As FaturamentoCartoesBO)
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Me.BDados.FecharConexao()
            Using escopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FaturamentoCartoesBO.DefinirBDados(Me.BDados)
                FaturamentoCartoesBO._salvar()
                escopo.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the connection only to check "Alterar" permission. Finally closes it after the return
    ''' value is built, so the new BO holds a reference to BDados whose connection is closed.
    ''' </summary>
    Public Function Novo() As FaturamentoCartoesBO
        Try
            Me.BDados.AbrirConexao()
            If Not (Me._acessoPermitido("Alterar")) Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return (New FaturamentoCartoesBO(Me.BDados))
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Checks "Incluir" and runs _incluir on the open connection without a TransactionScope. It
    ''' returns the Integer that _incluir produces, and the connection is closed in Finally after
    ''' that value is computed.
    ''' </summary>
    Public Function Incluir(ByRef FaturamentoCartoes As FaturamentoCartoesBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            FaturamentoCartoes.DefinirBDados(Me.BDados)
            Return FaturamentoCartoes._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Update path without a TransactionScope, checked against "Alterar"; the BO is bound to BDados
    ''' so its change uses the connection opened just above.
    ''' </summary>
    Public Sub Alterar(ByRef FaturamentoCartoes As FaturamentoCartoesBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            FaturamentoCartoes.DefinirBDados(Me.BDados)
            FaturamentoCartoes._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew
    ''' transaction. The first failing _excluir stops the loop, Complete is skipped, and disposal
    ''' rolls back the deletes already made.
    ''' </summary>
    Public Sub Excluir(ByRef FaturamentoCartoesBO As List(Of FaturamentoCartoesBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using escopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ' Each item is rebound to the connection opened inside the scope before its
                ' delete, so all deletes share the one transaction.
                For Each _FaturamentoCartoes As FaturamentoCartoesBO In FaturamentoCartoesBO
                    _FaturamentoCartoes.DefinirBDados(Me.BDados)
                    _FaturamentoCartoes._excluir()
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
    ''' Single-object delete following the same order as the batch overload: permission check on a
    ''' separate connection, then reopen inside a new transaction, delete, Complete.
    ''' </summary>
    Public Sub Excluir(ByRef FaturamentoCartoesBO As FaturamentoCartoesBO, Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Me.BDados.FecharConexao()
            Using escopo As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                FaturamentoCartoesBO.DefinirBDados(Me.BDados)
                FaturamentoCartoesBO._excluir()
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an action name to a permission result through an exact string match. Each of the five
    ''' recognised names sets the result to True, and any other name throws ErroGenericoException
    ''' instead of returning False. Callers open BDados before calling it because the user lookup
    ''' below is given BDados. The Friend _consultar and _obter rely on the connection already being
    ''' open.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _permitido As Boolean = False
        Dim _UsuarioGenericoBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)


        Select Case dsMetodo
            Case "Consultar"
                _permitido = True 'libera consulta apra todos por equanto
            Case "Incluir"
                _permitido = True 'libera inclusao apra todos por equanto
            Case "Alterar"
                _permitido = True 'libera alteração apra todos por equanto
            Case "Excluir"
                _permitido = True 'libera exclusão apra todos por equanto
            Case "Impremir"
                _permitido = True 'libera impressão apra todos por equanto
            ' An unrecognised action name, such as a misspelled one from a new caller, ends the
            ' operation here with an exception.
            Case Else

                Throw New ErroGenericoException("O usuário não tem permissão para modulo '" & "'. " & dsMetodo & " procure o suporte técnico")

        End Select
        Return _permitido
    End Function

End Class
