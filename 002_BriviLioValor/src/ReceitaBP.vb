' Manages receitas and the rows attached to them: each instance builds a BancoDeDados for the
' chosen module, and each public method opens BDados, often checks _acessoPermitido, hands the
' work to a DAL from FabricaDeDados or to a BO's _incluir, _alterar, _salvar, _consultar or
' _excluir, and closes BDados in Finally. Readers returned by the DAL are copied column by column
' into ReceitaBO, ItemReceitaBO, ContaAReceberDeReceitaBO, LanCcBancariaBO, LanCCPessoaBO or
' LanCaixaGeralBO objects, with DBNull turned into 0, String.Empty, False or Nothing. Multi-step
' writes run inside a TransactionScope with RequiresNew, so a receipt, its link rows and its bank,
' person-account, cash or receivable entry are written or removed together. Most
' underscore-prefixed Friend and Private methods do the same work without opening or closing
' BDados, so they can run inside a caller's open connection and scope; ExcluirReceita chains
' several of them into one cascade.
Imports BriviLio.Valor.Comum
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime. Every BO created here is
''' constructed with that BDados, and BOs passed in from outside are usually switched to it with
''' DefinirBDados before they are written.
''' </summary>
Public Class ReceitaBP

    ''' <summary>
    ''' Set once by a constructor and never replaced; all queries, permission checks and BO writes
    ''' go through it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be created with a module and a user, or, inside the
    ''' assembly, with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ReceitaBP sem informar o módulo do Sistema")
    End Sub

#Region "CONSTRUTOR"


    ''' <summary>
    ''' Each of the eleven listed modules gets a BancoDeDados built for that same module. For a
    ''' value not listed, _BDados stays Nothing, and the first method that calls BDados.AbrirConexao
    ''' then fails with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case ModuloSistema.Farmacia
                _BDados = New BancoDeDados(ModuloSistema.Farmacia)
            Case ModuloSistema.PDV
                _BDados = New BancoDeDados(ModuloSistema.PDV)
            Case ModuloSistema.Fiscal
                _BDados = New BancoDeDados(ModuloSistema.Fiscal)
            Case ModuloSistema.Administrativo
                _BDados = New BancoDeDados(ModuloSistema.Administrativo)
            Case ModuloSistema.Contabil
                _BDados = New BancoDeDados(ModuloSistema.Contabil)
            Case ModuloSistema.ContasVariaveis
                _BDados = New BancoDeDados(ModuloSistema.ContasVariaveis)
            Case ModuloSistema.Financeiro
                _BDados = New BancoDeDados(ModuloSistema.Financeiro)
            Case ModuloSistema.ContasAPagar
                _BDados = New BancoDeDados(ModuloSistema.ContasAPagar)
            Case ModuloSistema.ExtratoBancario
                _BDados = New BancoDeDados(ModuloSistema.ExtratoBancario)
            Case ModuloSistema.ContasAReceber
                _BDados = New BancoDeDados(ModuloSistema.ContasAReceber)
            Case ModuloSistema.AdmCondominio
                _BDados = New BancoDeDados(ModuloSistema.AdmCondominio)
        End Select
        _usuarioVO = UsuarioVO

    End Sub


    ''' <summary>
    ''' Lets other classes in the assembly pass in a BancoDeDados they already hold. The Friend
    ''' methods here then run against that object and against whatever connection and transaction it
    ''' already has open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region


#Region "PROPERTY"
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
    'Andamento: descreve o andamento do processamento de um comando
    Public Event AndamentoReceita(ByVal DsAndamento As String)

#End Region


#Region "SELECT"

    ''' <summary>
    ''' Opens BDados, checks the Consultar permission, then copies every row the DAL returns for the
    ''' filters into a new ReceitaBO bound to BDados. The defaults (0, Nothing, which for Date is
    ''' its default value, and an empty name) go to the DAL unchanged, and the DAL decides how to
    ''' treat them. No matching rows give an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoReceita As Int32 = 0, Optional ByVal NmCliente As String = "") As List(Of ReceitaBO)
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO
        Try
            ' Opened before the permission check because _acessoPermitido loads the user through
            ' Contexto._obterUsuario using BDados.
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._consultar(BDados, CdPessoaUsuaria, DtLancamentoInicial, DtLancamentoFinal, NoNota, NoReceita, NmCliente)

            ' DBNull becomes 0, String.Empty, False or Nothing below, so a 0 in the result can
            ' mean a stored zero or a missing value. For example, a row with a null Vl_Total
            ' yields VlTotal = 0.
            While dr.Read

                Obj = New ReceitaBO(BDados)

                With Obj
                    If Not dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_Receita") Is DBNull.Value Then .CdReceita = dr("Cd_Receita") Else .CdReceita = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ds_Receita") Is DBNull.Value Then .DsReceita = dr("Ds_Receita") Else .DsReceita = String.Empty
                    If Not dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = dr("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then .IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Nota") Is DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_TipoLiquidacao") Is DBNull.Value Then .NoTipoLiquidacao = dr("No_TipoLiquidacao") Else .NoTipoLiquidacao = 0
                    If Not dr("Vl_Total") Is DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If Not dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, is passed up only after the Finally
            ' block below has run.
            Throw ex
        Finally
            ' Runs on every exit path. If the permission check threw, dr is still Nothing, which
            ' is why the reader is tested before Close.
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return LST
    End Function

    ''' <summary>
    ''' Rejects the call only when both keys are zero, because both tests are joined with And.
    ''' CdPessoaUsuaria = 0 with NoReceita = 5 therefore passes and is sent to the DAL. At most one
    ''' row is copied.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As ReceitaBO
        If CdPessoaUsuaria = 0 And NoReceita = 0 Then
            Throw New Exception("Erro na consulta da Receita, não foi informado o código para pesquisa")
        End If

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim OBJ As ReceitaBO = Nothing
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdPessoaUsuaria, NoReceita)

            ' Only the first row is read; any further rows are ignored.
            If dr.Read Then

                OBJ = New ReceitaBO(BDados)

                With OBJ
                    If Not dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_Receita") Is DBNull.Value Then .CdReceita = dr("Cd_Receita") Else .CdReceita = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ds_Receita") Is DBNull.Value Then .DsReceita = dr("Ds_Receita") Else .DsReceita = String.Empty
                    If Not dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = dr("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then .IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Nota") Is DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_TipoLiquidacao") Is DBNull.Value Then .NoTipoLiquidacao = dr("No_TipoLiquidacao") Else .NoTipoLiquidacao = 0
                    If Not dr("Vl_Total") Is DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If Not dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        ' Nothing when no row matched, so callers must test the result before using it.
        Return OBJ
    End Function

    ''' <summary>
    ''' Same filters, permission check and column mapping as Consultar, but it never opens or closes
    ''' BDados. The caller must already have the connection open, which lets this run inside another
    ''' method's connection or transaction. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal DtLancamentoInicial As Date = Nothing, Optional ByVal DtLancamentoFinal As Date = Nothing, Optional ByVal NoNota As Int32 = 0, Optional ByVal NoReceita As Int32 = 0, Optional ByVal NmCliente As String = "") As List(Of ReceitaBO)
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._consultar(BDados, CdPessoaUsuaria, DtLancamentoInicial, DtLancamentoFinal, NoNota, NoReceita, NmCliente)

            While dr.Read

                Obj = New ReceitaBO(BDados)

                With Obj
                    If Not dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_Receita") Is DBNull.Value Then .CdReceita = dr("Cd_Receita") Else .CdReceita = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ds_Receita") Is DBNull.Value Then .DsReceita = dr("Ds_Receita") Else .DsReceita = String.Empty
                    If Not dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = dr("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then .IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Nota") Is DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_TipoLiquidacao") Is DBNull.Value Then .NoTipoLiquidacao = dr("No_TipoLiquidacao") Else .NoTipoLiquidacao = 0
                    If Not dr("Vl_Total") Is DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If Not dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return LST
    End Function

    ''' <summary>
    ''' Same key rule and mapping as Obter, but with no connection handling; the caller owns the
    ''' open connection. Returns Nothing when the reader has no row.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As ReceitaBO
        If CdPessoaUsuaria = 0 And NoReceita = 0 Then
            Throw New Exception("Erro na consulta da Receita, não foi informado o código para pesquisa")
        End If

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim OBJ As ReceitaBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdPessoaUsuaria, NoReceita)

            If dr.Read Then

                OBJ = New ReceitaBO(BDados)

                With OBJ
                    If Not dr("Cd_Cliente") Is DBNull.Value Then .CdCliente = dr("Cd_Cliente") Else .CdCliente = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_Receita") Is DBNull.Value Then .CdReceita = dr("Cd_Receita") Else .CdReceita = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ds_Receita") Is DBNull.Value Then .DsReceita = dr("Ds_Receita") Else .DsReceita = String.Empty
                    If Not dr("Dt_Inclusao") Is DBNull.Value Then .DtInclusao = dr("Dt_Inclusao") Else .DtInclusao = Nothing
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ic_LancamentoFeitoPeloSistema") Is DBNull.Value Then .IcLancamentoFeitoPeloSistema = dr("Ic_LancamentoFeitoPeloSistema") Else .IcLancamentoFeitoPeloSistema = False
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Nota") Is DBNull.Value Then .NoNota = dr("No_Nota") Else .NoNota = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_TipoLiquidacao") Is DBNull.Value Then .NoTipoLiquidacao = dr("No_TipoLiquidacao") Else .NoTipoLiquidacao = 0
                    If Not dr("Vl_Total") Is DBNull.Value Then .VlTotal = dr("Vl_Total") Else .VlTotal = 0
                    If Not dr("Nm_Cliente") Is DBNull.Value Then .NmCliente = dr("Nm_Cliente") Else .NmCliente = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try
        Return OBJ
    End Function

#End Region

    ''' <summary>
    ''' Checks the Alterar permission on its own connection, closes it, then opens it again inside a
    ''' new TransactionScope. Only items whose FoiAtualizado is True are written, each after being
    ''' pointed at this BDados. If one item fails, Complete is never reached and the items already
    ''' saved in this call are rolled back.
    ''' </summary>
    Public Sub Salvar(ByRef ReceitaBO As List(Of ReceitaBO))
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope is created so that the next AbrirConexao happens inside the
            ' scope, where the connection can join the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even when the caller already has an ambient
            ' one, so this save commits or rolls back on its own.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Obj As ReceitaBO In ReceitaBO
                    If Obj.FoiAtualizado Then
                        With Obj
                            .DefinirBDados(BDados)
                            ._salvar()
                        End With
                    End If
                Next
                ' Reached only if every _salvar returned. Otherwise Using disposes the scope
                ' without completion and the transaction is rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object form of the list overload, with the same permission check and the same
    ''' close-then-reopen around a RequiresNew scope. The object is saved whatever its FoiAtualizado
    ''' value.
    ''' </summary>
    Public Sub Salvar(ByRef ReceitaBO As ReceitaBO)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ReceitaBO
                    .DefinirBDados(BDados)
                    ._salvar()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region "INSERT"
    ''' <summary>
    ''' Opens BDados only for the Alterar permission check, then returns a new, unsaved ReceitaBO
    ''' constructed with this BDados. Finally closes the connection after the return value has been
    ''' built.
    ''' </summary>
    Public Function Novo() As ReceitaBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ReceitaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Checks the Incluir permission and returns the Integer produced by the object's _incluir. No
    ''' TransactionScope is created here, so the insert runs under whatever transaction is ambient
    ''' at the time of the call.
    ''' </summary>
    Public Function Incluir(ByRef Receita As ReceitaBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            With Receita
                .DefinirBDados(BDados)
                Return ._incluir()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "UPDATE"
    ''' <summary>
    ''' Same pattern as Incluir, using the Alterar permission and _alterar, with no transaction
    ''' scope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef Receita As ReceitaBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            With Receita
                .DefinirBDados(BDados)
                ._alterar()
            End With
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region


#Region "EXCLUSAO"
    ''' <summary>
    ''' Checks the Excluir permission, then deletes every object in the list inside one RequiresNew
    ''' scope. FoiAtualizado is not consulted here, unlike in the list form of Salvar.
    ''' </summary>
    Public Sub Excluir(ByRef ReceitaBO As List(Of ReceitaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' A failure on any item leaves Complete unreached, so the deletions already made
                ' in this call are rolled back.
                For Each Obj As ReceitaBO In ReceitaBO
                    With Obj
                        .DefinirBDados(BDados)
                        ._excluir()
                    End With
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
    ''' Single-object form: same permission check, then one _excluir inside its own RequiresNew
    ''' scope after re-pointing the object at BDados.
    ''' </summary>
    Public Sub Excluir(ByRef ReceitaBO As ReceitaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ReceitaBO
                    .DefinirBDados(BDados)
                    ._excluir()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "PRIVADAS"

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario, which needs BDados to be usable; every caller
    ''' has the connection open by this point. Consultar, Incluir, Alterar, Excluir and Impremir
    ''' return True. Any other name throws ErroGenericoException with that name in the message; for
    ''' example, passing "Salvar" throws, which is why the Salvar methods pass "Alterar".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        _acessoPermitido = False

        Dim Usuario As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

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
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

    End Function

#End Region

    ''' <summary>
    ''' Copies IcConcluido onto the object and inserts it inside its own RequiresNew scope,
    ''' returning the number from _incluir. No permission check is made and DefinirBDados is not
    ''' called, so the insert goes through whatever BancoDeDados the object was built with or last
    ''' given.
    ''' </summary>
    Public Function IncluirReceita(ByRef ReceitaBO As ReceitaBO, ByRef IcConcluido As Boolean) As Integer
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim NoReceita As Int32 = 0
        Try


            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ReceitaBO
                    .IcConcluido = IcConcluido
                    ' Captured before Complete. If _incluir throws, the scope rolls back and
                    ' nothing is returned.
                    NoReceita = ._incluir()
                End With
                scope.Complete()
            End Using

            ' Returned after the scope has been disposed, that is, after the transaction has
            ' committed.
            Return NoReceita

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates the receita and, when it is concluded, rebuilds its management-account postings in
    ''' the same RequiresNew scope. A failed rebuild therefore also undoes the update.
    ''' </summary>
    Public Sub AlterarReceita(ByRef ReceitaBO As ReceitaBO, ByRef IcConcluido As Boolean)
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ReceitaBO
                    .IcConcluido = IcConcluido
                    ._alterar()
                End With
                ' Postings are rebuilt only when IcConcluido is True, the company controls assets
                ' and liabilities in management accounts, and DtLancamento is on or after the
                ' company's start date. A receita dated one day before that start date keeps its
                ' existing postings.
                If IcConcluido Then
                    If Contexto.EmpresaUsuariaBO.IcControlarAtivoPassivoEmContaGerencial AndAlso
                       ReceitaBO.DtLancamento >= Contexto.EmpresaUsuariaBO.DtInicioControleAtivoPassivoEmContaGerencial Then
                        ' Old postings are removed first so the insert starts from none.
                        ' _incluirLancamentoContaGerencial then throws if the new postings do not
                        ' sum to zero, which rolls back this deletion and the _alterar above.
                        _excluirLancamentoContaGerencial(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)
                        _incluirLancamentoContaGerencial(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)
                    End If
                End If
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Decimal that the DAL computes for this receita. There is no permission check and
    ''' no mapping, only an open and close around the call.
    ''' </summary>
    Public Function ObterContrapartida(ByRef CdPessoaUsuaria As Int32, ByRef NoReceita As Int32) As Decimal
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Try
            BDados.AbrirConexao()
            Return DAL._obterContrapartida(BDados, CdPessoaUsuaria, NoReceita)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes a receita and everything hanging off it, all in one RequiresNew scope, so a failure
    ''' at any step rolls back every earlier deletion. Bank, person-account and cash counterparts go
    ''' first, then management-account postings, then receivables, then line items. The receita row
    ''' itself goes last, after every row that hangs off it.
    ''' </summary>
    Public Sub ExcluirReceita(ByRef ReceitaBO As ReceitaBO)
        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each of these three helpers first reads the keys it needs, then deletes link
                ' rows before the rows they name. They all use the already open BDados, so their
                ' deletions join this scope.
                _excluirContrapartidaPorContaCorrenteBancaria(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)
                _excluirContrapartidaPorContaCorrentePessoa(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)
                _excluirContrapartidaPorCaixa(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)

                ' Removes all management-account postings of the receita with a single DAL call,
                ' without reading them row by row.
                _excluirLancamentoContaGerencial(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)

                ' Deletes both the links between the receita and its receivables and the
                ' receivable rows themselves.
                _excluirContrapartidaPorContaAReceber(ReceitaBO.CdPessoaUsuaria, ReceitaBO.NoReceita)

                ' CdSeqReceita = 0 means no line-item group is referenced, so item deletion is
                ' skipped. Otherwise every item with that CdSeqReceita is listed and deleted.
                If ReceitaBO.CdSeqReceita <> 0 Then _excluirItemReceita(ReceitaBO.CdPessoaUsuaria, ReceitaBO.CdSeqReceita)

                ' ReceitaBO is deleted through the BancoDeDados it already holds; unlike Excluir,
                ' DefinirBDados is not called first.
                ReceitaBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#Region "FUNÇÕES FRIENDS"
    ''' <summary>
    ''' Uses ReceitaBO only to carry keys: each row fills CdPessoaUsuaria, NoReceita, NoRecebimento
    ''' and NoLanCcBancaria, and the other properties stay as the constructor left them. Needs the
    ''' caller's open connection; only the reader is closed here.
    ''' </summary>
    Friend Function _obterChavesParaExclusaoLancamentoContaBancaria(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ReceitaBO)

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO

        Try
            dr = DAL._obterChavesParaExclusaoLancamentoContaBancaria(BDados, CdPessoaUsuaria, NoReceita)
            While dr.Read
                Obj = New ReceitaBO(BDados)
                With Obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    ' A null key becomes 0, which _excluirContrapartidaPorContaCorrenteBancaria
                    ' treats as absent in its > 0 tests.
                    If Not dr("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return LST

    End Function
    ''' <summary>
    ''' Carries keys for person-account deletion. Besides the receita and receipt numbers, each row
    ''' brings CdPessoa, Dt_Lancamento and No_LancamentoCcPessoa, which
    ''' _excluirContrapartidaPorContaCorrentePessoa copies onto the link and entry objects it
    ''' deletes.
    ''' </summary>
    Friend Function _obterChavesParaExclusaoLancamentoContaCorrentePessoa(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ReceitaBO)

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO

        Try
            dr = DAL._obterChavesParaExclusaoLancamentoContaCorrentePessoa(BDados, CdPessoaUsuaria, NoReceita)
            While dr.Read
                Obj = New ReceitaBO(BDados)
                With Obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = dr("Cd_Pessoa") Else .CdPessoa = 0
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return LST

    End Function
    ''' <summary>
    ''' Carries keys for cash deletion, filling NoRecebimento and NoLancamentoCaixaGeral. Zeros that
    ''' come from null columns are filtered out by the AndAlso tests in
    ''' _excluirContrapartidaPorCaixa.
    ''' </summary>
    Friend Function _obterChavesParaExclusaoLancamentoCaixa(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ReceitaBO)

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO

        Try
            dr = DAL._obterChavesParaExclusaoLancamentoCaixa(BDados, CdPessoaUsuaria, NoReceita)
            While dr.Read
                Obj = New ReceitaBO(BDados)
                With Obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = dr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return LST

    End Function

    ''' <summary>
    ''' Carries keys for receivable deletion: each row gives a CdContaAReceber linked to the
    ''' receita, used by both passes of _excluirContrapartidaPorContaAReceber.
    ''' </summary>
    Friend Function _obterChavesParaExclusaoContaAReceber(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ReceitaBO)

        Dim DAL As IReceitaDAL = FabricaDeDados.FabricarReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim LST As New List(Of ReceitaBO)
        Dim Obj As ReceitaBO

        Try
            dr = DAL._obterChavesParaExclusaoContaAReceber(BDados, CdPessoaUsuaria, NoReceita)
            While dr.Read
                Obj = New ReceitaBO(BDados)
                With Obj
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                End With
                LST.Add(Obj)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return LST

    End Function

#End Region

#Region "ITEM RECEITA"
    ''' <summary>
    ''' Opens BDados and saves the item through its own _salvar. There is no permission check and no
    ''' TransactionScope, and the same instance that was passed in is returned.
    ''' </summary>
    Public Function SalvarItemReceita(ByVal ItemReceitaBO As ItemReceitaBO) As ItemReceitaBO
        Try
            BDados.AbrirConexao()
            Return _salvarItemReceita(ItemReceitaBO)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Deletes one item, identified by user, item number and sequence, inside an open and close of
    ''' BDados.
    ''' </summary>
    Public Sub ExcluirItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoItemReceita As Int32, ByVal CdSeqReceita As Int32)
        Try
            BDados.AbrirConexao()
            _excluirItemReceita(CdPessoaUsuaria, NoItemReceita, CdSeqReceita)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item of sequence CdSeqReceita for the user; an empty sequence deletes nothing
    ''' and raises no error.
    ''' </summary>
    Public Sub ExcluirItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdSeqReceita As Int32)
        Try
            BDados.AbrirConexao()
            _excluirItemReceita(CdPessoaUsuaria, CdSeqReceita)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Opens BDados around _consultarItemReceita, which has no permission check.
    ''' </summary>
    Public Function ConsultarItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdSeqReceita As Int32) As List(Of ItemReceitaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarItemReceita(CdPessoaUsuaria, CdSeqReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' The public parameters are ordered (user, item, sequence), while _obterItemReceita takes
    ''' (user, sequence, item). The call below reorders them, so keep both in step when changing
    ''' either signature.
    ''' </summary>
    Public Function ObterItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoItemReceita As Int32, ByVal CdSeqReceita As Int32) As ItemReceitaBO
        Try
            BDados.AbrirConexao()
            Return _obterItemReceita(CdPessoaUsuaria, CdSeqReceita, NoItemReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Saves through the item's own BancoDeDados, since DefinirBDados is not called, and returns
    ''' the same instance.
    ''' </summary>
    Friend Function _salvarItemReceita(ByVal ItemReceitaBO As ItemReceitaBO) As ItemReceitaBO

        With ItemReceitaBO
            ._salvar()
        End With

        Return ItemReceitaBO

    End Function
    ''' <summary>
    ''' Builds an item bound to this BDados with the three keys, reads it with _consultar, then
    ''' deletes it.
    ''' </summary>
    Friend Sub _excluirItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoItemReceita As Int32, ByVal CdSeqReceita As Int32)
        Dim Obj As New ItemReceitaBO(BDados)
        With Obj
            .CdPessoaUsuaria = CdPessoaUsuaria
            .NoItemReceita = NoItemReceita
            .CdSeqReceita = CdSeqReceita
            ._consultar()
            ._excluir()
        End With
    End Sub

    ''' <summary>
    ''' Lists the items of the sequence and, for each one, re-binds it to BDados, reads it again and
    ''' deletes it.
    ''' </summary>
    Friend Sub _excluirItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdSeqReceita As Int32)
        Dim Produtos As List(Of ItemReceitaBO) = _consultarItemReceita(CdPessoaUsuaria, CdSeqReceita)
        For Each obj As ItemReceitaBO In Produtos
            With obj
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Copies every item row of the sequence into an ItemReceitaBO, turning DBNull into 0, False or
    ''' String.Empty. Relies on the caller's open connection.
    ''' </summary>
    Friend Function _consultarItemReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdSeqReceita As Int32) As List(Of ItemReceitaBO)
        Dim DAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of ItemReceitaBO)
        Dim Obj As ItemReceitaBO
        Try

            dr = DAL._consultar(BDados, CdPessoaUsuaria, CdSeqReceita, 0)

            While dr.Read

                Obj = New ItemReceitaBO(BDados)

                With Obj
                    If Not dr("Cd_CentroDeResultado") Is DBNull.Value Then .CdCentroDeResultado = dr("Cd_CentroDeResultado") Else .CdCentroDeResultado = 0
                    If Not dr("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("Nm_HistoricoComplementar") Is DBNull.Value Then .NmHistoricoComplementar = dr("Nm_HistoricoComplementar") Else .NmHistoricoComplementar = String.Empty
                    If Not dr("No_ItemReceita") Is DBNull.Value Then .NoItemReceita = dr("No_ItemReceita") Else .NoItemReceita = 0
                    If Not dr("Vl_Lancamento") Is DBNull.Value Then .VlLancamento = dr("Vl_Lancamento") Else .VlLancamento = 0
                    If Not dr("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If Not dr("Nm_CentroDeResultado") Is DBNull.Value Then .NmCentroDeResultado = dr("Nm_CentroDeResultado") Else .NmCentroDeResultado = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With

                LST.Add(Obj)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LST

    End Function

    ''' <summary>
    ''' Checks each key on its own, unlike Obter, which rejects only the case where both are zero.
    ''' For example, CdPessoaUsuaria 1, CdSeqReceita 3 and NoItemReceita 0 throws. Opens and closes
    ''' BDados itself, even when reached from ObterItemReceita, which has already opened it.
    ''' </summary>
    Friend Function _obterItemReceita(ByRef CdPessoaUsuaria As Int32, ByRef CdSeqReceita As Int32, ByRef NoItemReceita As Int32) As ItemReceitaBO
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If

        If CdSeqReceita = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código CdSeqReceita para pesquisa")
        End If

        If NoItemReceita = 0 Then
            Throw New Exception("Erro na consulta da ItemReceita, não foi informado o código NoItemReceita para pesquisa")
        End If

        Dim DAL As IItemReceitaDAL = FabricaDeDados.FabricarItemReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing

        Dim OBJ As ItemReceitaBO = Nothing
        Try
            BDados.AbrirConexao()
            dr = DAL._obter(BDados, CdPessoaUsuaria, CdSeqReceita, NoItemReceita)

            ' Nothing is returned when no row matches.
            If dr.Read Then

                OBJ = New ItemReceitaBO(BDados)

                With OBJ
                    If Not dr("Cd_CentroDeResultado") Is DBNull.Value Then .CdCentroDeResultado = dr("Cd_CentroDeResultado") Else .CdCentroDeResultado = 0
                    If Not dr("Cd_ContaGerencial") Is DBNull.Value Then .CdContaGerencial = dr("Cd_ContaGerencial") Else .CdContaGerencial = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_SeqReceita") Is DBNull.Value Then .CdSeqReceita = dr("Cd_SeqReceita") Else .CdSeqReceita = 0
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("Nm_HistoricoComplementar") Is DBNull.Value Then .NmHistoricoComplementar = dr("Nm_HistoricoComplementar") Else .NmHistoricoComplementar = String.Empty
                    If Not dr("No_ItemReceita") Is DBNull.Value Then .NoItemReceita = dr("No_ItemReceita") Else .NoItemReceita = 0
                    If Not dr("Vl_Lancamento") Is DBNull.Value Then .VlLancamento = dr("Vl_Lancamento") Else .VlLancamento = 0
                    If Not dr("Nm_ContaGerencial") Is DBNull.Value Then .NmContaGerencial = dr("Nm_ContaGerencial") Else .NmContaGerencial = String.Empty
                    If Not dr("Nm_CentroDeResultado") Is DBNull.Value Then .NmCentroDeResultado = dr("Nm_CentroDeResultado") Else .NmCentroDeResultado = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return OBJ

    End Function

#End Region

#Region "CONTAS A RECEBER"
    '********************************CONTA A RECEBER********************************
    Public Function SalvarContaAReceberDeReceita(ByVal ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO) As ContaAReceberDeReceitaBO
        ' Creates or updates the receivable behind a receita, then saves the link row, both in one
        ' RequiresNew scope. A CdContaAReceber greater than zero means update: the existing
        ' receivable is loaded first, so fields not set below keep their stored values. Otherwise
        ' a new pending receivable is inserted and its number is written back onto the link
        ' object.
        Dim ContaAReceber As ContaAReceberBO
        Dim CdContaAReceber As Int32
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With ContaAReceberDeReceitaBO


                    ContaAReceber = New ContaAReceberBO(BDados)
                    With ContaAReceber
                        .CdPessoaUsuaria = ContaAReceberDeReceitaBO.CdPessoaUsuaria
                        .CdContaAReceber = ContaAReceberDeReceitaBO.CdContaAReceber
                        ' Loaded only for an existing receivable; for a new one, the properties
                        ' start as the constructor leaves them.
                        If .CdContaAReceber > 0 Then
                            ._consultar()
                        End If
                        .CdPessoa = ContaAReceberDeReceitaBO.CdCliente
                        .CdTipoContaAReceber = ContaAReceberDeReceitaBO.CdTipoContaAReceber
                        .DtVencimento = ContaAReceberDeReceitaBO.DtVencimento
                        .VlDebito = ContaAReceberDeReceitaBO.VlDebito
                        ' VlSaldo is the debit less the payments already recorded. VlDebito 100
                        ' with VlPagamentos 30 gives 70, equal values give 0, and VlPagamentos 120
                        ' against VlDebito 100 gives -20.
                        If .VlPagamentos = .VlDebito Then
                            .VlSaldo = 0
                        Else
                            .VlSaldo = .VlDebito - .VlPagamentos
                        End If

                        .NmIdDocumento = ContaAReceberDeReceitaBO.NmIdDocumento
                        ' CdCarCob here and CdOrigem below are fixed values for every receivable
                        ' created or changed by this method.
                        .CdCarCob = 1

                        ' Filled from the due date only while still unset (Nothing, the Date
                        ' default), so an existing receivable keeps its original emission date.
                        If .DtEmissao = Nothing Then .DtEmissao = ContaAReceberDeReceitaBO.DtVencimento

                        .DtVencPro = ContaAReceberDeReceitaBO.DtVencimento


                        ' DtLanc and CdFuncionario are overwritten on every save, with today's
                        ' date and the CdFuncionario held by Contexto.
                        .DtLanc = Now.Date
                        .CdFuncionario = Contexto.CdFuncionario
                        .CdOrigem = 1

                        ' Decided by the link object's CdContaAReceber, the same value used above
                        ' to choose whether to load.
                        If ContaAReceberDeReceitaBO.CdContaAReceber > 0 Then
                            CdContaAReceber = .CdContaAReceber
                            ._alterar()
                        Else
                            .NoSituacaoPagamento = Enumerador.SituacaoPagamento.Pendente
                            ' Only new receivables get the Pendente status and a note naming the
                            ' receita; for example, NoReceita 42 gives "RECEITA: 42". Updates
                            ' leave both untouched.
                            .DsObservacao = "RECEITA: " & ContaAReceberDeReceitaBO.NoReceita
                            CdContaAReceber = ._incluir()
                        End If
                    End With

                    With ContaAReceberDeReceitaBO
                        ' The link is saved with the number returned by _incluir (new receivable)
                        ' or the existing number (update), which keeps the link and the receivable
                        ' in step.
                        .CdContaAReceber = CdContaAReceber
                        ._salvar()
                    End With

                    ' Called only after both writes. Any exception above skips it and the scope
                    ' rolls both back.
                    scope.Complete()
                End With
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Returns the same object it received, now carrying the receivable number.
        Return ContaAReceberDeReceitaBO
    End Function

    ''' <summary>
    ''' Deletes only the link row between the receita and the receivable; the receivable itself
    ''' stays. By contrast, _excluirContrapartidaPorContaAReceber removes both.
    ''' </summary>
    Public Sub ExcluirContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdContaAReceber As Int32, ByVal NoReceita As Int32)
        Dim ContaAReceberDeReceitaBO As ContaAReceberDeReceitaBO
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ContaAReceberDeReceitaBO = New ContaAReceberDeReceitaBO(BDados)
                With ContaAReceberDeReceitaBO
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .CdContaAReceber = CdContaAReceber
                    .NoReceita = NoReceita
                    ._consultar()
                    ._excluir()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    Public Sub ExcluirContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Opens BDados around _consultarContaAReceberDeReceita, which performs the Consultar
    ''' permission check.
    ''' </summary>
    Public Function ConsultarContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ContaAReceberDeReceitaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarContaAReceberDeReceita(CdPessoaUsuaria, NoReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Opens BDados around _obterContaAReceberDeReceita, which checks its keys and the Consultar
    ''' permission.
    ''' </summary>
    Public Function ObterContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdContaAReceber As Int32, ByVal NoReceita As Int32) As ContaAReceberDeReceitaBO
        Try
            BDados.AbrirConexao()
            Return _obterContaAReceberDeReceita(CdPessoaUsuaria, CdContaAReceber, NoReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Lists every link row of the receita and deletes each one after re-binding and re-reading it.
    ''' Receivables themselves are not touched.
    ''' </summary>
    Friend Sub _excluirContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim ContaAReceberDeReceitaS As List(Of ContaAReceberDeReceitaBO) = _consultarContaAReceberDeReceita(CdPessoaUsuaria, NoReceita)
        For Each obj As ContaAReceberDeReceitaBO In ContaAReceberDeReceitaS
            With obj
                .DefinirBDados(BDados)
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Requires an open connection. Checks the Consultar permission, then copies every link row,
    ''' including descriptive columns such as Nm_Pessoa and Ds_SituacaoPagamento, with DBNull turned
    ''' into 0, False, Nothing or String.Empty.
    ''' </summary>
    Friend Function _consultarContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of ContaAReceberDeReceitaBO)
        Dim DAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of ContaAReceberDeReceitaBO)
        Dim Obj As ContaAReceberDeReceitaBO
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._consultar(BDados, 0, CdPessoaUsuaria, NoReceita)

            While dr.Read

                Obj = New ContaAReceberDeReceitaBO(BDados)

                With Obj
                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_TipoContaAReceber") Is DBNull.Value Then .CdTipoContaAReceber = dr("Cd_TipoContaAReceber") Else .CdTipoContaAReceber = 0
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("Vl_Debito") Is DBNull.Value Then .VlDebito = dr("Vl_Debito") Else .VlDebito = 0
                    If Not dr("Vl_Pagamentos") Is DBNull.Value Then .VlPagamentos = dr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If Not dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If Not dr("Ds_TipoFaturamento") Is DBNull.Value Then .DsTipoFaturamento = dr("Ds_TipoFaturamento") Else .DsTipoFaturamento = String.Empty
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not dr("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = dr("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If Not dr("Nm_Descricao") Is DBNull.Value Then .NmDescricao = dr("Nm_Descricao") Else .NmDescricao = String.Empty
                    If Not dr("Nm_ContaReceber") Is DBNull.Value Then .NmContaReceber = dr("Nm_ContaReceber") Else .NmContaReceber = String.Empty
                    If Not dr("Ds_Origem") Is DBNull.Value Then .DsOrigem = dr("Ds_Origem") Else .DsOrigem = String.Empty
                    If Not dr("Nm_CarCob") Is DBNull.Value Then .NmCarCob = dr("Nm_CarCob") Else .NmCarCob = String.Empty
                    If Not dr("Ds_SituacaoPagamento") Is DBNull.Value Then .DsSituacaoPagamento = dr("Ds_SituacaoPagamento") Else .DsSituacaoPagamento = String.Empty
                    If Not dr("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = dr("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With

                LST.Add(Obj)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LST

    End Function

    ''' <summary>
    ''' Throws only when all three keys are zero; for example, CdContaAReceber 0, CdPessoaUsuaria 1
    ''' and NoReceita 0 passes to the DAL. Returns Nothing if no row is found.
    ''' </summary>
    Friend Function _obterContaAReceberDeReceita(ByVal CdPessoaUsuaria As Int32, ByVal CdContaAReceber As Int32, ByVal NoReceita As Int32) As ContaAReceberDeReceitaBO
        If CdContaAReceber = 0 And CdPessoaUsuaria = 0 And NoReceita = 0 Then
            Throw New Exception("Erro na consulta da ContaAReceberDeReceita, não foi informado o código para pesquisa")
        End If

        Dim DAL As IContaAReceberDeReceitaDAL = FabricaDeDados.FabricarContaAReceberDeReceitaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim OBJ As ContaAReceberDeReceitaBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = DAL._obter(BDados, CdContaAReceber, CdPessoaUsuaria, NoReceita)

            If dr.Read Then

                OBJ = New ContaAReceberDeReceitaBO(BDados)

                With OBJ
                    If Not dr("Cd_ContaAReceber") Is DBNull.Value Then .CdContaAReceber = dr("Cd_ContaAReceber") Else .CdContaAReceber = 0
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not dr("Cd_TipoContaAReceber") Is DBNull.Value Then .CdTipoContaAReceber = dr("Cd_TipoContaAReceber") Else .CdTipoContaAReceber = 0
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not dr("No_Receita") Is DBNull.Value Then .NoReceita = dr("No_Receita") Else .NoReceita = 0
                    If Not dr("Vl_Debito") Is DBNull.Value Then .VlDebito = dr("Vl_Debito") Else .VlDebito = 0
                    If Not dr("Vl_Pagamentos") Is DBNull.Value Then .VlPagamentos = dr("Vl_Pagamentos") Else .VlPagamentos = 0
                    If Not dr("Vl_Saldo") Is DBNull.Value Then .VlSaldo = dr("Vl_Saldo") Else .VlSaldo = 0
                    If Not dr("Dt_Vencimento") Is DBNull.Value Then .DtVencimento = dr("Dt_Vencimento") Else .DtVencimento = Nothing
                    If Not dr("Ds_TipoFaturamento") Is DBNull.Value Then .DsTipoFaturamento = dr("Ds_TipoFaturamento") Else .DsTipoFaturamento = String.Empty
                    If Not dr("Nm_Pessoa") Is DBNull.Value Then .NmPessoa = dr("Nm_Pessoa") Else .NmPessoa = String.Empty
                    If Not dr("Nm_Funcionario") Is DBNull.Value Then .NmFuncionario = dr("Nm_Funcionario") Else .NmFuncionario = String.Empty
                    If Not dr("Nm_Descricao") Is DBNull.Value Then .NmDescricao = dr("Nm_Descricao") Else .NmDescricao = String.Empty
                    If Not dr("Nm_ContaReceber") Is DBNull.Value Then .NmContaReceber = dr("Nm_ContaReceber") Else .NmContaReceber = String.Empty
                    If Not dr("Ds_Origem") Is DBNull.Value Then .DsOrigem = dr("Ds_Origem") Else .DsOrigem = String.Empty
                    If Not dr("Nm_CarCob") Is DBNull.Value Then .NmCarCob = dr("Nm_CarCob") Else .NmCarCob = String.Empty
                    If Not dr("Ds_SituacaoPagamento") Is DBNull.Value Then .DsSituacaoPagamento = dr("Ds_SituacaoPagamento") Else .DsSituacaoPagamento = String.Empty
                    If Not dr("Nm_IdDocumento") Is DBNull.Value Then .NmIdDocumento = dr("Nm_IdDocumento") Else .NmIdDocumento = String.Empty
                    If Not dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = dr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return OBJ

    End Function

    ''' <summary>
    ''' Makes two passes over the same key list. The first removes every link between the receita
    ''' and a receivable; the second removes the receivable rows those links named. Each pass reuses
    ''' one BO instance and changes only its keys between iterations.
    ''' </summary>
    Private Sub _excluirContrapartidaPorContaAReceber(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim Obj As ContaAReceberDeReceitaBO
        Dim ObjContaAReceber As ContaAReceberBO
        Dim ListaReceita As List(Of ReceitaBO) = New List(Of ReceitaBO)
        ListaReceita = _obterChavesParaExclusaoContaAReceber(CdPessoaUsuaria, NoReceita)
        Obj = New ContaAReceberDeReceitaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaReceita
            With Obj
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .CdContaAReceber = LanReceita.CdContaAReceber
                .NoReceita = LanReceita.NoReceita
                ._consultar()
                ._excluir()
            End With
        Next
        ' Starts only after all links are gone, so no link row still names a receivable when that
        ' receivable is deleted.
        ObjContaAReceber = New ContaAReceberBO(BDados)
        For Each itemRec As ReceitaBO In ListaReceita
            With ObjContaAReceber
                .CdPessoaUsuaria = itemRec.CdPessoaUsuaria
                .CdContaAReceber = itemRec.CdContaAReceber
                ._consultar()
                ._excluir()
            End With
        Next
    End Sub

#End Region

#Region "FINANCEIRO"

    '********************************LANCAMENTO BANCARIO********************************
#Region "CONTA CORRENTE BANCARIA"

    ''' <summary>
    ''' Records a bank-account receipt for a receita in one RequiresNew scope: it finds or creates
    ''' the RecebimentoBO, links it to the receita, saves the bank entry, then links the receipt to
    ''' that entry. The order matters because each later step needs a number returned by an earlier
    ''' one.
    ''' </summary>
    Public Function SalvarLancamentoBancarioReceita(ByVal LanCcBancaria As LanCcBancariaBO) As LanCcBancariaBO
        Dim CdRecebimento As Int32
        Dim NoLanCcBancaria As Int32
        Dim RecBco As RecebimentoPorLanCcBancariaBO
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                RecBco = New RecebimentoPorLanCcBancariaBO(BDados)

                With RecBco
                    ' An existing bank entry (NoLanCcBancaria > 0) is looked up through its
                    ' receipt link to recover the receipt number. A new entry starts with 0, which
                    ' leads to a new receipt below.
                    If LanCcBancaria.NoLanCcBancaria > 0 Then

                        .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                        .NoLanCcBancaria = LanCcBancaria.NoLanCcBancaria
                        ._consultarPorNoLanCcBancaria()

                        CdRecebimento = RecBco.NoRecebimento
                    Else
                        CdRecebimento = 0
                    End If
                End With


                ' The receipt mirrors the bank entry: planned date, amount and document id are
                ' copied, interest is 0 and the full amount counts as amortization. For example,
                ' VlLancamento 250 gives VlRecebimento 250, VlJurosRec 0 and VlAmortizacao 250.
                ' CdTipoRecebimento is a fixed value here.
                With New RecebimentoBO(BDados)
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoRecebimento = CdRecebimento
                    .DtRecebimento = LanCcBancaria.DtLanPrevisto
                    .VlRecebimento = LanCcBancaria.VlLancamento
                    .NmIdDocumentoRec = LanCcBancaria.IdLancamento
                    .CdTipoRecebimento = 3
                    .VlJurosRec = 0
                    .VlAmortizacao = .VlRecebimento

                    .CdAgenciaRec = LanCcBancaria.CdAgencia
                    .CdBancoRec = LanCcBancaria.CdBanco
                    .CdContaRec = LanCcBancaria.CdConta

                    ' A positive NoRecebimento updates the receipt that was found. Otherwise
                    ' _incluir returns the new number that every step below uses.
                    If .NoRecebimento > 0 Then
                        CdRecebimento = .NoRecebimento
                        ._alterar()
                    Else
                        CdRecebimento = ._incluir()
                    End If
                End With

                ' Links the receita to the receipt; _salvar is called for both new and existing
                ' receipts.
                With New RecebimentoDeReceitaBO(BDados)
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoReceita = LanCcBancaria.NoReceita
                    .NoRecebimento = CdRecebimento
                    ._salvar()
                End With


                ' The bank entry is inserted or updated according to its own number, and that
                ' number is kept for the link written next.
                With LanCcBancaria
                    If .NoLanCcBancaria > 0 Then
                        NoLanCcBancaria = .NoLanCcBancaria
                        ._alterar()
                    Else
                        NoLanCcBancaria = ._incluir()
                    End If
                End With

                ' RecBco, used above only for the lookup, is reused to store the link between
                ' receipt and bank entry with the final numbers.
                With RecBco
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoRecebimento = CdRecebimento
                    .NoLanCcBancaria = NoLanCcBancaria
                    ._salvar()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        ' Returns the same object it received.
        Return LanCcBancaria
    End Function


    ''' <summary>
    ''' Removes a bank receipt inside one RequiresNew scope. The receipt number is recovered from
    ''' the bank link, then the rows that name the receipt (bank link, bank entry, receita link) are
    ''' deleted, and the receipt itself goes last.
    ''' </summary>
    Public Sub ExcluirLancamentoBancarioReceita(ByVal LanCcBancaria As LanCcBancariaBO)
        Dim NoRecebimento As Int32
        Dim RecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO
        Dim RecebimentoDeReceita As RecebimentoDeReceitaBO
        Dim Recebimento As RecebimentoBO
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The caller supplies only the user, receita and bank entry number; the receipt
                ' number is found through this link.
                RecebimentoPorLanCcBancaria = New RecebimentoPorLanCcBancariaBO(BDados)
                With RecebimentoPorLanCcBancaria
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoLanCcBancaria = LanCcBancaria.NoLanCcBancaria
                    ._consultarPorNoLanCcBancaria()
                    NoRecebimento = RecebimentoPorLanCcBancaria.NoRecebimento
                End With


                ' Read now but deleted only after the bank link and the bank entry, so its keys
                ' are still loaded when its turn comes.
                RecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
                With RecebimentoDeReceita
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoReceita = LanCcBancaria.NoReceita
                    .NoRecebimento = NoRecebimento
                    ._consultar()
                End With


                ' The same link object is re-keyed with the recovered receipt number and read
                ' again by its full key before it is deleted.
                With RecebimentoPorLanCcBancaria
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoRecebimento = NoRecebimento
                    .NoLanCcBancaria = LanCcBancaria.NoLanCcBancaria
                    ._consultar()
                    ._excluir()
                End With

                With LanCcBancaria
                    ._excluir()
                End With

                With RecebimentoDeReceita
                    ._excluir()
                End With

                ' The receipt is deleted by key without a _consultar first, unlike the other rows
                ' in this method.
                Recebimento = New RecebimentoBO(BDados)
                With Recebimento
                    .CdPessoaUsuaria = LanCcBancaria.CdPessoaUsuaria
                    .NoRecebimento = NoRecebimento
                    ._excluir()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub ExcluirContaBanco(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)

    End Sub
    ''' <summary>
    ''' Opens BDados around _consultarLancamentoBancarioReceita, which has no permission check.
    ''' </summary>
    Public Function ConsultarLancamentoBancarioReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCcBancariaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarLancamentoBancarioReceita(CdPessoaUsuaria, NoReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    Public Function ObterLancamentoBancario(ByVal CdPessoaUsuaria As Int32, ByVal CdContaAReceber As Int32, ByVal NoReceita As Int32) As LanCcBancariaBO
        Try
            BDados.AbrirConexao()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Copies only the entry number, type name, id and amount, for display; the other properties of
    ''' each LanCcBancariaBO stay as the constructor set them. Requires an open connection.
    ''' </summary>
    Friend Function _consultarLancamentoBancarioReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCcBancariaBO)
        Dim DAL As ILanCcBancariaDAL = FabricaDeDados.FabricarLanCcBancariaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of LanCcBancariaBO)
        Dim Obj As LanCcBancariaBO
        Try

            dr = DAL._consultarLancamentoBancarioReceita(BDados, CdPessoaUsuaria, NoReceita)

            While dr.Read

                Obj = New LanCcBancariaBO(BDados)

                With Obj
                    If Not dr("No_LanCcBancaria") Is DBNull.Value Then .NoLanCcBancaria = dr("No_LanCcBancaria") Else .NoLanCcBancaria = 0
                    If Not dr("Nm_TipoLanCcBancaria") Is DBNull.Value Then .NmTipoLanCcBancaria = dr("Nm_TipoLanCcBancaria") Else .NmTipoLanCcBancaria = String.Empty
                    If Not dr("Id_Lancamento") Is DBNull.Value Then .IdLancamento = dr("Id_Lancamento") Else .IdLancamento = String.Empty
                    If Not dr("Vl_Lancamento") Is DBNull.Value Then .VlLancamento = dr("Vl_Lancamento") Else .VlLancamento = 0
                End With

                LST.Add(Obj)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LST

    End Function

#End Region


#Region "CONTA CORRENTE A PESSOA"
    ''' <summary>
    ''' Removes a person-account receipt inside one RequiresNew scope. The receita link is loaded
    ''' first, then the link between receipt and entry and the person-account entry are deleted,
    ''' then the receita link, and the RecebimentoBO last. The LanCCPessoa passed in must carry
    ''' CdPessoaUsuaria, NoReceita, NoRecebimento, CdCliente and NoLancamentoCcPessoa.
    ''' </summary>
    Public Sub ExcluirLancamentoContaCorreteReceita(ByVal LanCCPessoa As LanCCPessoaBO)
        Dim Recebimento As RecebimentoDeReceitaBO
        Dim Recebimento_Pessoa As RecebimentoPorLanCcPessoaBO
        Dim RecebimentoPde As RecebimentoBO
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                Recebimento = New RecebimentoDeReceitaBO(BDados)
                With Recebimento
                    .CdPessoaUsuaria = LanCCPessoa.CdPessoaUsuaria
                    .NoReceita = LanCCPessoa.NoReceita
                    .NoRecebimento = LanCCPessoa.NoRecebimento
                    ._consultar()
                End With

                Recebimento_Pessoa = New RecebimentoPorLanCcPessoaBO(BDados)
                ' The link between receipt and person-account entry is found by user and receipt
                ' number only, then deleted.
                With Recebimento_Pessoa
                    .CdPessoaUsuaria = LanCCPessoa.CdPessoaUsuaria
                    .NoRecebimento = LanCCPessoa.NoRecebimento
                    ._consultar()
                    ._excluir()
                End With

                With LanCCPessoa
                    ' CdPessoa is filled from CdCliente before the entry is read, matching how
                    ' SalvarLancamentoContaCorreteReceita stores it.
                    .CdPessoa = LanCCPessoa.CdCliente
                    .NoLancamentoCcPessoa = LanCCPessoa.NoLancamentoCcPessoa
                    ._consultar()
                    ._excluir()
                End With


                With Recebimento
                    ._excluir()
                End With

                RecebimentoPde = New RecebimentoBO(BDados)
                With RecebimentoPde
                    .CdPessoaUsuaria = LanCCPessoa.CdPessoaUsuaria
                    .NoRecebimento = LanCCPessoa.NoRecebimento
                    ._consultar()
                    ._excluir()
                End With

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Saves a receipt paid through the client's person account in one RequiresNew scope. The
    ''' RecebimentoBO is inserted or updated and linked to the receita, the person-account entry is
    ''' inserted or updated, and the link between receipt and entry is saved with the numbers from
    ''' the earlier steps.
    ''' </summary>
    Public Function SalvarLancamentoContaCorreteReceita(ByVal LanCCPessoa As LanCCPessoaBO) As LanCCPessoaBO
        Dim NoRecebimento As Int32
        Dim LanCcPessoaBO As LanCCPessoaBO
        Dim NoLancamentoCcPessoa As Int32
        Dim RecebimentoPde As RecebimentoBO
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()


                RecebimentoPde = New RecebimentoBO(BDados)

                With RecebimentoPde
                    .CdPessoaUsuaria = LanCCPessoa.CdPessoaUsuaria
                    ' The date is passed through Format with dd/MM/yyyy before being assigned,
                    ' which leaves out the time of day.
                    .DtRecebimento = Format(LanCCPessoa.DtLancamento, "dd/MM/yyyy")
                    .VlRecebimento = LanCCPessoa.VlLancamento
                    .VlJurosRec = 0
                    .VlAmortizacao = .VlRecebimento
                    .NoRecebimento = LanCCPessoa.NoRecebimento

                    ' NoRecebimento = 0 means a new receipt, and the result of _incluir then keys
                    ' the links below.
                    If .NoRecebimento = 0 Then
                        NoRecebimento = ._incluir()
                    Else
                        NoRecebimento = RecebimentoPde.NoRecebimento
                        ._alterar()
                    End If

                End With

                With New RecebimentoDeReceitaBO(BDados)
                    .CdPessoaUsuaria = LanCCPessoa.CdPessoaUsuaria
                    .NoReceita = LanCCPessoa.NoReceita
                    .NoRecebimento = NoRecebimento
                    ._salvar()
                End With

                LanCcPessoaBO = LanCCPessoa

                With LanCcPessoaBO
                    ' The entry is booked for the client: CdPessoa comes from CdCliente, and the
                    ' same value is used for the link below.
                    .CdPessoa = .CdCliente
                    .DtLancamento = Format(.DtLancamento, "dd/MM/yyyy")
                    ' The history text names the receita and the invoice; for example, NoReceita
                    ' 42 and NoNota 1001 give "Recebimento Receita:42 NF:1001".
                    .DsHistorico = "Recebimento Receita:" & Trim(.NoReceita) & " NF:" & Trim(.NoNota)
                    .VlLancamento = .VlLancamento
                    ' Marked as a receipt-type entry and as not typed in by hand (FlDigitado
                    ' False).
                    .TpLancamento = TipoLancamentoCC.Recebimento
                    .FlDigitado = False

                    .NoLancamentoCcPessoa = LanCcPessoaBO.NoLancamentoCcPessoa
                    ' Zero inserts a new entry and keeps the returned number; any other value
                    ' keeps the existing number and updates the entry.
                    If .NoLancamentoCcPessoa = 0 Then
                        NoLancamentoCcPessoa = ._incluir()
                    Else
                        NoLancamentoCcPessoa = LanCcPessoaBO.NoLancamentoCcPessoa
                        ._alterar()
                    End If
                End With

                ' The link stores the same five values that
                ' _excluirContrapartidaPorContaCorrentePessoa later reads back to find and delete
                ' it: user, person, date, entry number and receipt number.
                With New RecebimentoPorLanCcPessoaBO(BDados)
                    .NoRecebimento = NoRecebimento
                    .NoLancamentoCcPessoa = NoLancamentoCcPessoa
                    .CdPessoaUsuaria = LanCcPessoaBO.CdPessoaUsuaria
                    .CdPessoa = LanCcPessoaBO.CdCliente
                    .DtLancamento = Format(LanCcPessoaBO.DtLancamento, "dd/MM/yyyy")
                    ._salvar()
                End With

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return LanCCPessoa
    End Function

    ''' <summary>
    ''' Opens BDados around _consultarLancamentoContaCorreteReceita, which also opens and closes it
    ''' itself.
    ''' </summary>
    Public Function ConsultarLancamentoContaCorreteReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCCPessoaBO)
        Try
            BDados.AbrirConexao()
            Return _consultarLancamentoContaCorreteReceita(CdPessoaUsuaria, NoReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Unlike the other Friend queries, this one opens BDados itself and closes it in Finally, even
    ''' when called from ConsultarLancamentoContaCorreteReceita, which has already opened it. Copies
    ''' the entry number, receipt number, date, history and amount.
    ''' </summary>
    Friend Function _consultarLancamentoContaCorreteReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCCPessoaBO)
        Dim DAL As ILanCCPessoaDAL = FabricaDeDados.FabricarLanCCPessoaDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of LanCCPessoaBO)
        Dim Obj As LanCCPessoaBO
        Try
            BDados.AbrirConexao()
            dr = DAL._consultarLancamentoContaCorreteReceita(BDados, CdPessoaUsuaria, NoReceita)

            While dr.Read

                Obj = New LanCCPessoaBO(BDados)

                With Obj
                    If Not dr("No_LancamentoCcPessoa") Is DBNull.Value Then .NoLancamentoCcPessoa = dr("No_LancamentoCcPessoa") Else .NoLancamentoCcPessoa = 0
                    If Not dr("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ds_Historico") Is DBNull.Value Then .DsHistorico = dr("Ds_Historico") Else .DsHistorico = String.Empty
                    If Not dr("Vl_Lancamento") Is DBNull.Value Then .VlLancamento = dr("Vl_Lancamento") Else .VlLancamento = 0
                End With

                LST.Add(Obj)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then
                dr.Close()
            End If
        End Try

        Return LST

    End Function

#End Region

    ''' <summary>
    ''' Deletes the bank-side counterparts of a receita in three passes over one key list: links
    ''' between receipt and bank entry, then bank entries, then links between receita and receipt.
    ''' Needs the caller's open connection and is called from ExcluirReceita inside its scope.
    ''' </summary>
    Private Sub _excluirContrapartidaPorContaCorrenteBancaria(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)

        Dim ListaLanReceita As List(Of ReceitaBO) = New List(Of ReceitaBO)
        ListaLanReceita = _obterChavesParaExclusaoLancamentoContaBancaria(CdPessoaUsuaria, NoReceita)

        Dim ObjRecebimentoPorLanCcBancaria As RecebimentoPorLanCcBancariaBO
        Dim ObjLanCcBancaria As LanCcBancariaBO
        Dim ObjRecebimentoDeReceita As RecebimentoDeReceitaBO

        'já que não vamos fazer contulta na join, chave é composta, 
        'temos que obter separadamente as tabelas filhos antes de 
        'excluir a tabela pai

        ObjRecebimentoPorLanCcBancaria = New RecebimentoPorLanCcBancariaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjRecebimentoPorLanCcBancaria
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .NoRecebimento = LanReceita.NoRecebimento
                .NoLanCcBancaria = LanReceita.NoLanCcBancaria
                ' Uses Or, so a row is processed when either key is positive; for example,
                ' NoRecebimento 0 with NoLanCcBancaria 7 is still read and deleted. A row with
                ' both keys at 0 is skipped.
                If LanReceita.NoRecebimento > 0 Or LanReceita.NoLanCcBancaria > 0 Then
                    ._consultar()
                    ._excluir()
                End If
            End With
        Next

        ObjLanCcBancaria = New LanCcBancariaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjLanCcBancaria
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .NoLanCcBancaria = LanReceita.NoLanCcBancaria
                ' Only rows that actually name a bank entry reach the entry deletion.
                If LanReceita.NoLanCcBancaria > 0 Then
                    ._consultar()
                    ._excluir()
                End If
            End With
        Next

        ObjRecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjRecebimentoDeReceita
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .NoReceita = LanReceita.NoReceita
                .NoRecebimento = LanReceita.NoRecebimento
                ' A row is processed if either NoReceita or NoRecebimento is positive.
                If LanReceita.NoReceita > 0 Or LanReceita.NoRecebimento > 0 Then
                    ._consultar()
                    ._excluir()
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Person-account counterpart of the bank helper: links first, then entries, then receita
    ''' links. There are no &gt; 0 tests here, so every key row returned is read and deleted,
    ''' including rows whose null columns were turned into 0.
    ''' </summary>
    Private Sub _excluirContrapartidaPorContaCorrentePessoa(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim ListaLanReceita As List(Of ReceitaBO) = New List(Of ReceitaBO)
        ListaLanReceita = _obterChavesParaExclusaoLancamentoContaCorrentePessoa(CdPessoaUsuaria, NoReceita)

        Dim ObjLanCCPessoa As LanCCPessoaBO
        Dim ObjRecebimentoPorLanCcPessoa As RecebimentoPorLanCcPessoaBO
        Dim ObjRecebimentoDeReceita As RecebimentoDeReceitaBO

        'já que não vamos fazer contulta na join, chave é composta, 
        'temos que obter separadamente as tabelas filhos antes de 
        'excluir a tabela pai

        ObjRecebimentoPorLanCcPessoa = New RecebimentoPorLanCcPessoaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjRecebimentoPorLanCcPessoa
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .CdPessoa = LanReceita.CdPessoa
                ' The link is identified by five fields, the same ones
                ' SalvarLancamentoContaCorreteReceita writes.
                .DtLancamento = LanReceita.DtLancamento
                .NoLancamentoCcPessoa = LanReceita.NoLancamentoCcPessoa
                .NoRecebimento = LanReceita.NoRecebimento
                ._consultar()
                ._excluir()
            End With
        Next

        ' Entries are found by person, date and entry number, one reused instance re-keyed on each
        ' iteration.
        ObjLanCCPessoa = New LanCCPessoaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjLanCCPessoa
                .CdPessoa = LanReceita.CdPessoa
                .DtLancamento = LanReceita.DtLancamento
                .NoLancamentoCcPessoa = LanReceita.NoLancamentoCcPessoa
                ._consultar()
                ._excluir()
            End With
        Next

        ObjRecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            With ObjRecebimentoDeReceita
                .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                .NoReceita = LanReceita.NoReceita
                .NoRecebimento = LanReceita.NoRecebimento
                ._consultar()
                ._excluir()
            End With
        Next

    End Sub

#Region "CONTAS GERENCIAIS"
    ''' <summary>
    ''' Runs _excluirLancamentoContaGerencial in its own RequiresNew scope, so the deletion commits
    ''' only when the DAL call returns without error.
    ''' </summary>
    Public Sub ExcluirLancamentoContaGerencial(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                _excluirLancamentoContaGerencial(CdPessoaUsuaria, NoReceita)
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' One DAL call that removes all management-account postings of the receita, with no reader and
    ''' no per-row work. It uses the caller's open connection and transaction.
    ''' </summary>
    Friend Sub _excluirLancamentoContaGerencial(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim DAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim ContaGerenciolDAL As IContaGerencialDAL = DAL
        With ContaGerenciolDAL
            ._excluirLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoReceita)
        End With
    End Sub


    ''' <summary>
    ''' Inserts the receita's management-account postings through the DAL, then asks the DAL for
    ''' their sum, and throws if that sum is not zero.
    ''' </summary>
    Friend Sub _incluirLancamentoContaGerencial(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim DAL As IContaGerencialDAL = FabricaDeDados.FabricarContaGerencialDAL()
        Dim ContaGerenciolDAL As IContaGerencialDAL = DAL
        Dim Soma As Decimal
        With ContaGerenciolDAL
            ._incluirLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoReceita)
        End With

        ContaGerenciolDAL = DAL
        Soma = ContaGerenciolDAL._somarLancamentoContaGerencial(BDados, CdPessoaUsuaria, NoReceita)
        ' Postings and their counterpart must cancel out. +100 and -100 give 0 and pass, while
        ' +100 and -99.50 give 0.50 and throw, with the difference shown with two decimals. When
        ' called from AlterarReceita, the throw also rolls back the insert, because both run in
        ' the same scope.
        If Soma <> 0 Then
            Throw New Exception("Erro na soma dos lançamentos das contas gerenciais, soma dos lançamentos e contrapartida deve ser zero, diferença:" & Format(Soma, "###,###,##0.00"))
        End If
    End Sub

#End Region

#Region "CAIXA"
    ''' <summary>
    ''' Records a cash receipt for a receita in one RequiresNew scope, in the same order as the bank
    ''' and person-account versions: receipt, receita link, cash entry, then the link between
    ''' receipt and cash entry.
    ''' </summary>
    Public Function SalvarCaixaGeralDeReceita(ByVal LanCaixaGeralBO As LanCaixaGeralBO) As LanCaixaGeralBO
        Dim CdRecebimento As Int32
        Dim CdLancamentoCaixaGeral As Int32

        Dim ObjRecebimento As RecebimentoBO
        Dim ObjRecebimentoDeReceita As RecebimentoDeReceitaBO
        Dim ObjRecebimentoPorCaixa As RecebimentoPorCaixaBO

        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ObjRecebimento = New RecebimentoBO(BDados)
                With ObjRecebimento
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoRecebimento = LanCaixaGeralBO.NoRecebimento
                    .DtRecebimento = LanCaixaGeralBO.DtLancamento
                    .VlRecebimento = LanCaixaGeralBO.VlLancamento
                    ' Typed as a cash receipt, with interest 0 and the full amount as
                    ' amortization; for example, 80 received gives VlRecebimento 80, VlJurosRec 0
                    ' and VlAmortizacao 80.
                    .CdTipoRecebimento = TipoRecebimento.Caixa
                    .VlJurosRec = 0
                    .VlAmortizacao = LanCaixaGeralBO.VlLancamento
                    ' Stamped with the current date and time on every save, including updates.
                    .DtLancamento = Date.Parse(Now)
                    ' NoRecebimento 0 on the cash entry object means a new receipt. Otherwise the
                    ' existing receipt is updated and its number reused.
                    If .NoRecebimento = 0 Then
                        CdRecebimento = ._incluir()
                    Else
                        CdRecebimento = .NoRecebimento
                        ._alterar()
                    End If
                End With

                ObjRecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
                With ObjRecebimentoDeReceita
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoReceita = LanCaixaGeralBO.NoReceita
                    .NoRecebimento = CdRecebimento
                    ._salvar()
                End With

                With LanCaixaGeralBO
                    ' Same rule for the cash entry: 0 inserts it and keeps the new number, any
                    ' other value updates it.
                    If .NoLancamentoCaixaGeral = 0 Then
                        CdLancamentoCaixaGeral = ._incluir()
                    Else
                        CdLancamentoCaixaGeral = .NoLancamentoCaixaGeral
                        ._alterar()
                    End If
                End With

                ' The link needs both numbers produced above, which is why it is written last.
                ObjRecebimentoPorCaixa = New RecebimentoPorCaixaBO(BDados)
                With ObjRecebimentoPorCaixa
                    .NoRecebimento = CdRecebimento
                    .NoLancamentoCaixaGeral = CdLancamentoCaixaGeral
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    ._salvar()
                End With
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return LanCaixaGeralBO
    End Function


    ''' <summary>
    ''' Deletes a cash receipt: loads the receita link, deletes the link between receipt and cash
    ''' entry, the cash entry and the receita link, then reads and deletes the receipt. The object
    ''' passed in must carry CdPessoaUsuaria, NoReceita, NoRecebimento and NoLancamentoCaixaGeral.
    ''' </summary>
    Public Sub ExcluirCaixaGeralDeReceita(ByVal LanCaixaGeralBO As LanCaixaGeralBO)
        Dim ObjRecebimentoDeReceita As RecebimentoDeReceitaBO
        Dim ObjRecebimentoPorCaixa As RecebimentoPorCaixaBO
        Dim ObjRecebimento As RecebimentoBO

        Try
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()

                ObjRecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
                With ObjRecebimentoDeReceita
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoReceita = LanCaixaGeralBO.NoReceita
                    .NoRecebimento = LanCaixaGeralBO.NoRecebimento
                    ._consultar()
                End With

                ObjRecebimentoPorCaixa = New RecebimentoPorCaixaBO(BDados)
                With ObjRecebimentoPorCaixa
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoRecebimento = LanCaixaGeralBO.NoRecebimento
                    .NoLancamentoCaixaGeral = LanCaixaGeralBO.NoLancamentoCaixaGeral
                    ._consultar()
                    ._excluir()
                End With

                With LanCaixaGeralBO
                    ._excluir()
                End With
                With ObjRecebimentoDeReceita
                    ._excluir()
                End With

                ' The receipt goes last, after every row that names it has been deleted.
                ObjRecebimento = New RecebimentoBO(BDados)
                With ObjRecebimento
                    .CdPessoaUsuaria = LanCaixaGeralBO.CdPessoaUsuaria
                    .NoRecebimento = LanCaixaGeralBO.NoRecebimento
                    ._consultar()
                    ._excluir()
                End With

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens BDados around _consultarCaixaGeralPorReceita, which has no permission check.
    ''' </summary>
    Public Function ConsultarCaixaGeralPorReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCaixaGeralBO)

        Try
            BDados.AbrirConexao()
            Return _consultarCaixaGeralPorReceita(CdPessoaUsuaria, NoReceita)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Copies the cash entries of the receita. Unlike most mappings here, a null Ds_Historico
    ''' becomes Nothing rather than String.Empty, so callers should allow a null history. Requires
    ''' an open connection.
    ''' </summary>
    Friend Function _consultarCaixaGeralPorReceita(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32) As List(Of LanCaixaGeralBO)

        Dim DAL As ILanCaixaGeralDAL = FabricaDeDados.FabricarLanCaixaGeralDAL()
        Dim dr As Common.DbDataReader = Nothing
        Dim LST As New List(Of LanCaixaGeralBO)
        Dim Obj As LanCaixaGeralBO
        Try
            dr = DAL._consultarCaixaGeralPorReceita(BDados, CdPessoaUsuaria, NoReceita)

            While dr.Read

                Obj = New LanCaixaGeralBO(BDados)

                With Obj
                    If Not dr("No_LancamentoCaixaGeral") Is DBNull.Value Then .NoLancamentoCaixaGeral = dr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = 0
                    If Not dr("No_Recebimento") Is DBNull.Value Then .NoRecebimento = dr("No_Recebimento") Else .NoRecebimento = 0
                    If Not dr("Dt_Lancamento") Is DBNull.Value Then .DtLancamento = dr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If Not dr("Ds_Historico") Is DBNull.Value Then .DsHistorico = dr("Ds_Historico") Else .DsHistorico = Nothing
                    If Not dr("Vl_Lancamento") Is DBNull.Value Then .VlLancamento = dr("Vl_Lancamento") Else .VlLancamento = 0
                End With

                LST.Add(Obj)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If

        End Try

        Return LST

    End Function
    ''' <summary>
    ''' Cash counterpart of the bank helper, with the same three passes. Each pass requires every
    ''' key it uses to be positive (AndAlso), so rows with a key turned into 0 from null are
    ''' skipped.
    ''' </summary>
    Private Sub _excluirContrapartidaPorCaixa(ByVal CdPessoaUsuaria As Int32, ByVal NoReceita As Int32)
        Dim ListaLanReceita As List(Of ReceitaBO) = New List(Of ReceitaBO)
        ListaLanReceita = _obterChavesParaExclusaoLancamentoCaixa(CdPessoaUsuaria, NoReceita)

        Dim ObjRecebimentoPorCaixa As RecebimentoPorCaixaBO
        Dim ObjLanCaixaGeral As LanCaixaGeralBO
        Dim ObjRecebimentoDeReceita As RecebimentoDeReceitaBO

        'já que não vamos fazer contulta na join, chave é composta, 
        'temos que obter separadamente as tabelas filhos antes de 
        'excluir a tabela pai

        ObjRecebimentoPorCaixa = New RecebimentoPorCaixaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            ' All three keys must be positive. For example, CdPessoaUsuaria 1, NoRecebimento 0 and
            ' NoLancamentoCaixaGeral 9 skips the link, but the next pass still deletes cash entry
            ' 9.
            If LanReceita.CdPessoaUsuaria > 0 AndAlso LanReceita.NoRecebimento > 0 AndAlso LanReceita.NoLancamentoCaixaGeral > 0 Then
                With ObjRecebimentoPorCaixa
                    .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                    .NoRecebimento = LanReceita.NoRecebimento
                    .NoLancamentoCaixaGeral = LanReceita.NoLancamentoCaixaGeral
                    ._consultar()
                    ._excluir()
                End With

            End If
        Next

        ObjLanCaixaGeral = New LanCaixaGeralBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            If LanReceita.CdPessoaUsuaria > 0 AndAlso LanReceita.NoLancamentoCaixaGeral > 0 Then
                With ObjLanCaixaGeral
                    .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                    .NoLancamentoCaixaGeral = LanReceita.NoLancamentoCaixaGeral
                    ._consultar()
                    ._excluir()
                End With
            End If
        Next

        ObjRecebimentoDeReceita = New RecebimentoDeReceitaBO(BDados)
        For Each LanReceita As ReceitaBO In ListaLanReceita
            If LanReceita.CdPessoaUsuaria > 0 AndAlso LanReceita.NoReceita > 0 AndAlso LanReceita.NoRecebimento > 0 Then
                With ObjRecebimentoDeReceita
                    .CdPessoaUsuaria = LanReceita.CdPessoaUsuaria
                    .NoReceita = LanReceita.NoReceita
                    .NoRecebimento = LanReceita.NoRecebimento
                    ._consultar()
                    ._excluir()
                End With
            End If
        Next

    End Sub

#End Region

#End Region

End Class
