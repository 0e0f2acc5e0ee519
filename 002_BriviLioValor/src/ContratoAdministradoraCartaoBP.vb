' Business layer for ContratoAdministradoraCartao records. It reads them through the data-access
' object built by FabricaDeDados and turns each row of the returned reader into a
' ContratoAdministradoraCartaoBO. It also drives saves, inserts, updates and deletes on those
' objects. Every public method opens the shared BancoDeDados, runs _acessoPermitido, does its work
' and closes the connection in Finally. The Friend _consultar and _obter skip opening and closing,
' so they rely on a connection the caller already holds. Batch and single save or delete first
' close the connection after the permission check, then reopen it inside a RequiresNew
' TransactionScope and commit through Complete.
Imports System.Transactions

Public Class ContratoAdministradoraCartaoBP

    ''' <summary>
    ''' Single BancoDeDados shared by every method here and handed to each BO through DefinirBDados
    ''' or the BO constructor, so all of them work over the same connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region "Construtores"



    ''' <summary>
    ''' Picks the BancoDeDados for the given module, always with an empty second argument. A module
    ''' value not listed in the Select leaves _BDados as Nothing, and the first BDados.AbrirConexao
    ''' call then raises a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        Select Case NoModuloSistema
            Case Is = Comum.Enumerador.ModuloSistema.aprovacoes
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.aprovacoes, "")
            Case Is = Comum.Enumerador.ModuloSistema.compartilhado
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.compartilhado, "")
            Case Is = Comum.Enumerador.ModuloSistema.compras
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.compras, "")
            Case Is = Comum.Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECF, "")
            Case Is = Comum.Enumerador.ModuloSistema.faturamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.faturamento, "")
            Case Is = Comum.Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoVenda, "")
            Case Is = Comum.Enumerador.ModuloSistema.Curso
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Curso, "")
            Case Is = Comum.Enumerador.ModuloSistema.EDI
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EDI, "")
            Case Is = Comum.Enumerador.ModuloSistema.Shopping
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Shopping, "")
            Case Is = Comum.Enumerador.ModuloSistema.Padrao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Padrao, "")
            Case Is = Comum.Enumerador.ModuloSistema.Pedido
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Pedido, "")
        End Select
        _usuarioVO = UsuarioVO

    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns instead of building one. That lets this
    ''' instance share the caller's connection, which _consultar and _obter need because they never
    ''' open one themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        MyBase.New()
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Always throws, so the class can only be used through a constructor that supplies a module or
    ''' a BancoDeDados.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContratoAdministradoraCartaoBP sem informar o módulo do Sistema")
    End Sub
#End Region

#Region "Propriedades"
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
#End Region

    Public Event AndamentoContratoAdministradoraCartao(ByVal DsAndamento As String)

#Region "Consultar/Obter"

    ''' <summary>
    ''' An omitted filter arrives as Nothing, which for Int32 is 0, so the DAL receives 0 for each
    ''' filter left out. Returns an empty list, never Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraCartao As Int32 = Nothing,
                                     Optional ByVal CdPessoaUsuaria As Int32 = Nothing) As List(Of ContratoAdministradoraCartaoBO)
        Dim DAO As IContratoAdministradoraCartaoDAL
        DAO = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New List(Of ContratoAdministradoraCartaoBO)

            Try
                BDados.AbrirConexao()
                ' The connection is opened before the check because _acessoPermitido resolves the
                ' user through Contexto with BDados. A denied user still reaches Finally, which
                ' closes the connection.
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._consultar(BDados, CdAdministradoraCartao, CdPessoaUsuaria)
            While dr.Read
                Dim BO As ContratoAdministradoraCartaoBO
                BO = New ContratoAdministradoraCartaoBO(BDados)
                With BO
                    ' Each column maps DBNull to Nothing, which becomes 0 for the Int32 properties
                    ' and False for IcSincronizado. A NULL Cd_Banco and a stored 0 therefore give
                    ' the same BO value.
                    If Not dr.Item("Cd_AdministradoraCartao") Is DBNull.Value

                        .CdAdministradoraCartao = CType(dr.Item("Cd_AdministradoraCartao"), System.Int32)
                            Else
                                .CdAdministradoraCartao = Nothing
                    End If
                    If Not dr.Item("Cd_Agencia") Is DBNull.Value

                        .CdAgencia = CType(dr.Item("Cd_Agencia"), System.Int32)
                            Else
                                .CdAgencia = Nothing
                    End If
                    If Not dr.Item("Cd_Banco") Is DBNull.Value

                        .CdBanco = CType(dr.Item("Cd_Banco"), System.Int32)
                            Else
                                .CdBanco = Nothing
                    End If
                    If Not dr.Item("Cd_Conta") Is DBNull.Value

                        .CdConta = CType(dr.Item("Cd_Conta"), System.Int32)
                            Else
                                .CdConta = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value

                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), System.Int32)
                            Else
                                .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value

                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), System.Boolean)
                            Else
                                .IcSincronizado = Nothing
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value

                        .NoCheckSum = CType(dr.Item("No_CheckSum"), System.Int32)
                            Else
                                .NoCheckSum = Nothing
                    End If
                End With
                ' One BO is added per row, in reader order, and each BO is bound to the same
                ' BDados.
                lista.Add(BO)
            End While
        Catch ex As Exception
                Throw ex
        Finally
                ' Runs on success and on every exception, including the permission one. It closes
                ' the connection before the reader.
                BDados.FecharConexao()
                ' dr starts as Nothing, so this guard skips Close when the failure happens before
                ' DAO._consultar returns a reader.
                If Not dr Is Nothing Then dr.Close()
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Parameters are ByRef but never reassigned. Returns Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraCartao as int32,ByRef CdPessoaUsuaria as int32) as ContratoAdministradoraCartaoBO
        ' Uses And, so it throws only when both codes are 0. For example, Obter(5, 0) or Obter(0,
        ' 7) passes on to the DAL.
        If CdAdministradoraCartao = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ContratoAdministradoraCartao, não foi informado o código para pesquisa")
        Dim DAO As IContratoAdministradoraCartaoDAL
        DAO = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL
        Dim dr As Common.DbDataReader
        Dim ItemBO As ContratoAdministradoraCartaoBO = Nothing

            Try
                BDados.AbrirConexao()
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._obter(BDados,CdAdministradoraCartao,CdPessoaUsuaria)
                 ' Only the first row is read. Any further rows from DAO._obter are ignored.
                 If dr.Read Then
                Dim BO As ContratoAdministradoraCartaoBO
                BO = New ContratoAdministradoraCartaoBO(BDados)
                With BO
                    If Not dr.Item("Cd_AdministradoraCartao") Is DBNull.Value

                        .CdAdministradoraCartao = CType(dr.Item("Cd_AdministradoraCartao"), System.Int32)
                            Else
                                .CdAdministradoraCartao = Nothing
                    End If
                    If Not dr.Item("Cd_Agencia") Is DBNull.Value

                        .CdAgencia = CType(dr.Item("Cd_Agencia"), System.Int32)
                            Else
                                .CdAgencia = Nothing
                    End If
                    If Not dr.Item("Cd_Banco") Is DBNull.Value

                        .CdBanco = CType(dr.Item("Cd_Banco"), System.Int32)
                            Else
                                .CdBanco = Nothing
                    End If
                    If Not dr.Item("Cd_Conta") Is DBNull.Value

                        .CdConta = CType(dr.Item("Cd_Conta"), System.Int32)
                            Else
                                .CdConta = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value

                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), System.Int32)
                            Else
                                .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value

                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), System.Boolean)
                            Else
                                .IcSincronizado = Nothing
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value

                        .NoCheckSum = CType(dr.Item("No_CheckSum"), System.Int32)
                            Else
                                .NoCheckSum = Nothing
                    End If
                End With
                     ' ItemBO stays Nothing unless a row was read, and that Nothing is what the
                     ' caller gets for "not found".
                     ItemBO = BO
                End If
        Catch ex As Exception
                Throw ex
        Finally
                BDados.FecharConexao()
                If Not dr Is Nothing Then dr.Close()
        End Try
        Return ItemBO
    End Function 
#End Region

#Region "Consultar/Obter Interno"
''' <summary>
''' Same filtering and row mapping as Consultar, but without opening or closing BDados. The caller
''' must already have the connection open, and it stays open when this returns or throws.
''' </summary>
Friend Function _consultar(Optional ByVal CdAdministradoraCartao As Int32 = Nothing,
                                     Optional ByVal CdPessoaUsuaria As Int32 = Nothing) As List(Of ContratoAdministradoraCartaoBO)
        Dim DAO As IContratoAdministradoraCartaoDAL
        DAO = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim lista As New List(Of ContratoAdministradoraCartaoBO)

            Try
                ' The permission check runs on the caller's open connection.
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._consultar(BDados, CdAdministradoraCartao, CdPessoaUsuaria)
            While dr.Read
                Dim BO As ContratoAdministradoraCartaoBO
                BO = New ContratoAdministradoraCartaoBO(BDados)
                With BO
                    If Not dr.Item("Cd_AdministradoraCartao") Is DBNull.Value

                        .CdAdministradoraCartao = CType(dr.Item("Cd_AdministradoraCartao"), System.Int32)
                            Else
                                .CdAdministradoraCartao = Nothing
                    End If
                    If Not dr.Item("Cd_Agencia") Is DBNull.Value

                        .CdAgencia = CType(dr.Item("Cd_Agencia"), System.Int32)
                            Else
                                .CdAgencia = Nothing
                    End If
                    If Not dr.Item("Cd_Banco") Is DBNull.Value

                        .CdBanco = CType(dr.Item("Cd_Banco"), System.Int32)
                            Else
                                .CdBanco = Nothing
                    End If
                    If Not dr.Item("Cd_Conta") Is DBNull.Value

                        .CdConta = CType(dr.Item("Cd_Conta"), System.Int32)
                            Else
                                .CdConta = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value

                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), System.Int32)
                            Else
                                .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value

                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), System.Boolean)
                            Else
                                .IcSincronizado = Nothing
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value

                        .NoCheckSum = CType(dr.Item("No_CheckSum"), System.Int32)
                            Else
                                .NoCheckSum = Nothing
                    End If
                End With
                lista.Add(BO)
            End While
        Catch ex As Exception
                Throw ex
        Finally
                ' Only the reader is closed here. Connection lifetime belongs to whoever opened
                ' BDados.
                If Not dr Is Nothing Then dr.Close()
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' Internal form of Obter with the same "both codes 0" guard and first-row-only read. It leaves
    ''' the connection as it found it.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraCartao as int32,ByRef CdPessoaUsuaria as int32) as ContratoAdministradoraCartaoBO
        If CdAdministradoraCartao = Nothing And CdPessoaUsuaria = Nothing Then Throw New Exception("Erro na consulta da ContratoAdministradoraCartao, não foi informado o código para pesquisa")
        Dim DAO As IContratoAdministradoraCartaoDAL
        DAO = FabricaDeDados.FabricarContratoAdministradoraCartaoDAL
        Dim dr As Common.DbDataReader
        Dim ItemBO As ContratoAdministradoraCartaoBO = Nothing

            Try
                If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAO._obter(BDados,CdAdministradoraCartao,CdPessoaUsuaria)
                 If dr.Read Then
                Dim BO As ContratoAdministradoraCartaoBO
                BO = New ContratoAdministradoraCartaoBO(BDados)
                With BO
                    If Not dr.Item("Cd_AdministradoraCartao") Is DBNull.Value

                        .CdAdministradoraCartao = CType(dr.Item("Cd_AdministradoraCartao"), System.Int32)
                            Else
                                .CdAdministradoraCartao = Nothing
                    End If
                    If Not dr.Item("Cd_Agencia") Is DBNull.Value

                        .CdAgencia = CType(dr.Item("Cd_Agencia"), System.Int32)
                            Else
                                .CdAgencia = Nothing
                    End If
                    If Not dr.Item("Cd_Banco") Is DBNull.Value

                        .CdBanco = CType(dr.Item("Cd_Banco"), System.Int32)
                            Else
                                .CdBanco = Nothing
                    End If
                    If Not dr.Item("Cd_Conta") Is DBNull.Value

                        .CdConta = CType(dr.Item("Cd_Conta"), System.Int32)
                            Else
                                .CdConta = Nothing
                    End If
                    If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value

                        .CdPessoaUsuaria = CType(dr.Item("Cd_PessoaUsuaria"), System.Int32)
                            Else
                                .CdPessoaUsuaria = Nothing
                    End If
                    If Not dr.Item("Ic_Sincronizado") Is DBNull.Value

                        .IcSincronizado = CType(dr.Item("Ic_Sincronizado"), System.Boolean)
                            Else
                                .IcSincronizado = Nothing
                    End If
                    If Not dr.Item("No_CheckSum") Is DBNull.Value

                        .NoCheckSum = CType(dr.Item("No_CheckSum"), System.Int32)
                            Else
                                .NoCheckSum = Nothing
                    End If
                End With
                     ItemBO = BO
                End If
        Catch ex As Exception
                Throw ex
        Finally
                ' Closes the reader only, leaving BDados open for the caller.
                If Not dr Is Nothing Then dr.Close()
        End Try
        Return ItemBO
    End Function

#End Region
#Region "Salvar/Incluir/Alterar"
    '	Salvar (com transação)
Public Sub Salvar(ByRef ContratoAdministradoraCartaoBO As List(Of ContratoAdministradoraCartaoBO))
        ' Saves only the items flagged as changed, all inside one new transaction. If any _salvar
        ' throws, Complete is never reached and disposing the scope rolls back the whole batch.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' Closed after the permission check so that the next open happens inside the
            ' TransactionScope. ADO.NET connections enlist in the ambient transaction when they
            ' are opened.
            BDados.FecharConexao()
            ' RequiresNew starts its own transaction even if the caller is already inside one, so
            ' this batch commits or rolls back on its own.
            Using Transacao As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each BO As ContratoAdministradoraCartaoBO In ContratoAdministradoraCartaoBO
                    ' Items with FoiAtualizado False are skipped. An empty list, or one with no
                    ' changed items, still completes an empty transaction.
                    If BO.FoiAtualizado Then
                        ' Rebinds each BO to this instance's BDados before saving, so every save
                        ' runs on the connection opened inside the scope.
                        BO.DefinirBDados(BDados)
                        BO._salvar()
                    End If
                Next
                ' Marks the scope for commit. The commit happens when End Using disposes it, after
                ' the loop has finished without error.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection again after the scope is disposed, whether the transaction
            ' committed or rolled back.
            BDados.FecharConexao()
        End Try
    End Sub

	''' <summary>
	''' Unlike the list overload, this one does not look at FoiAtualizado and always calls _salvar
	''' inside its own RequiresNew transaction.
	''' </summary>
	Public Sub Salvar(ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using Transacao As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                    ContratoAdministradoraCartaoBO.DefinirBDados(BDados)
                    ContratoAdministradoraCartaoBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

''' <summary>
''' Requires "Incluir" permission. The BO is bound to BDados, but Finally closes the connection
''' before the caller receives it, so later work on the BO reopens the connection through this
''' class's methods.
''' </summary>
Public Function Novo() As ContratoAdministradoraCartaoBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ContratoAdministradoraCartaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '	Incluir
    Public Function Incluir(ByRef ContratoAdministradoraCartao As ContratoAdministradoraCartaoBO) As Int32
        ' Runs _incluir with no TransactionScope and returns its Int32 result unchanged. Any
        ' exception is rethrown after the connection is closed.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ContratoAdministradoraCartao.DefinirBDados(BDados)
            Return ContratoAdministradoraCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    '	Alterar
    Public Sub Alterar(ByRef ContratoAdministradoraCartao As ContratoAdministradoraCartaoBO)
        ' Applies _alterar directly under "Alterar" permission. It has no transaction and does not
        ' check FoiAtualizado.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ContratoAdministradoraCartao.DefinirBDados(BDados)
            ContratoAdministradoraCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"

	''' <summary>
	''' Deletes every item in the list, with no FoiAtualizado filter, in one RequiresNew
	''' transaction. A failure on any item skips Complete and rolls back the deletes already done in
	''' the batch.
	''' </summary>
	Public Sub Excluir(ByRef ContratoAdministradoraCartaoBO As List(Of ContratoAdministradoraCartaoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Transacao As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                ' Reopened inside the scope for the same reason as in Salvar: the deletes must run
                ' on a connection opened under this transaction.
                BDados.AbrirConexao()
                    For Each BO as ContratoAdministradoraCartaoBO in ContratoAdministradoraCartaoBO
                        BO.DefinirBDados(BDados)
                        BO._excluir()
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
	''' Single-item form of the list Excluir, with the same close, reopen and Complete sequence
	''' around one _excluir call.
	''' </summary>
	Public Sub Excluir(ByRef ContratoAdministradoraCartaoBO As ContratoAdministradoraCartaoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using Transacao As New System.Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                    ContratoAdministradoraCartaoBO.DefinirBDados(BDados)
                    ContratoAdministradoraCartaoBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Acessos"
#Disable Warning
    ''' <summary>
    ''' The result depends only on the exact dsMetodo string. "Consultar", "Incluir", "Alterar",
    ''' "Excluir" and "Imprimir" return True, so the False branches in callers never fire for these
    ''' names. Any other string, such as "Listar", throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim retorno As Boolean = False
        ' Runs before the Select and uses BDados, so it needs the connection the public methods
        ' open beforehand. An error here surfaces before any permission decision is made.
        Dim usuarioAtual As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Imprimir"
                retorno = True
            Case Else
                ' The message joins dsMetodo with the support hint. For example, "Listar" produces
                ' "...ContratoAdministradoraCartao : Listar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo ContratoAdministradoraCartao : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return retorno
    End Function
#Enable Warning
#End Region

End Class
