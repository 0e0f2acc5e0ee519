' Loads and persists payment rows (bank, agency, account, check digits, payment date and value,
' checksum) keyed by four numbers: file, batch, user and record. Every public method opens the
' shared BancoDeDados connection, runs _acessoPermitido, and closes the connection in a Finally
' block. Reads ask a DAL obtained from FabricaDeDados for a data reader and map each row into a
' RegistroLoteArquivoCNAB240BO. Writes hand the BO objects to their own _salvar, _incluir,
' _alterar or _excluir after binding them to this class's BancoDeDados, and saves or deletes of
' one or many objects run inside a new TransactionScope. The Friend _consultar and _obter do the
' same mapping without touching the connection, so they depend on a caller that already opened it.
Imports BriviLio.Valor.Comum
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador

''' <summary>
''' Each instance keeps one BancoDeDados and one UsuarioVO for its whole life, and every method
''' reuses them, so an instance is tied to a single module's database and a single user.
''' </summary>
Public Class RegistroLoteArquivoCNAB240BP

#Region " Campos "
    ''' <summary>
    ''' Shared by every method and handed to every BO this class creates or receives, so a BO's own
    ''' persistence runs on the same connection this class opened.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Read only by _acessoPermitido, which resolves the user from it.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region " Contrutores "

    ''' <summary>
    ''' Creation without arguments is refused with an exception, so every instance must name a
    ''' module or receive an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe RegistroLoteArquivoCNAB240BP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own new BancoDeDados built with an empty second argument; a
    ''' module value outside the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.Caixa : _BDados = New BancoDeDados(ModuloSistema.Caixa, "")
            Case ModuloSistema.CNAB : _BDados = New BancoDeDados(ModuloSistema.CNAB, "")
            Case ModuloSistema.Contabil : _BDados = New BancoDeDados(ModuloSistema.Contabil, "")
            Case ModuloSistema.Extractor : _BDados = New BancoDeDados(ModuloSistema.Extractor, "")
            Case ModuloSistema.ECF : _BDados = New BancoDeDados(ModuloSistema.ECF, "")
            Case ModuloSistema.NFe : _BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.CTe : _BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.SPED : _BDados = New BancoDeDados(ModuloSistema.SPED, "")
            Case ModuloSistema.NFSe : _BDados = New BancoDeDados(ModuloSistema.NFSe, "")
            Case ModuloSistema.Financeiro : _BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that reuses a BancoDeDados supplied by the caller, letting other classes of
    ''' the assembly share one connection, for example with the Friend _consultar and _obter that
    ''' expect it already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Exposes the shared connection object, so code holding this instance can pass the same
    ''' BancoDeDados along.
    ''' </summary>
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
#End Region

#Region " Eventos "
    Public Event AndamentoRegistroLoteArquivoCNAB240(ByVal DsAndamento As String)
#End Region

#Region " Metodos "

#Region " Metodos Publicos "

    ''' <summary>
    ''' Opens the connection, checks the Consultar permission, then turns every row of the DAL
    ''' reader into a BO. The four filters go to the DAL unchanged, zeros included. With no matching
    ''' rows the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdArquivoCNAB240 As Int32 = 0, Optional ByVal CdLoteArquivoCNAB240 As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoRegistroLoteArquivoCNAB240 As Int32 = 0) As List(Of RegistroLoteArquivoCNAB240BO)
        ' The DAL is requested from FabricaDeDados on each call rather than kept in a field.
        Dim _dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
        Dim dr As DbDataReader = Nothing
        Dim _ListaDeDominios As New List(Of RegistroLoteArquivoCNAB240BO)
        Dim _RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO
        Try
            BDados.AbrirConexao()
            If (_acessoPermitido("Consultar")) Then
                dr = _dal._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
                ' Each row gets a fresh BO bound to BDados. A DBNull column becomes a neutral
                ' value: 0 for codes and numbers, DateTime.MinValue for the date, an empty string
                ' for check digits, False for the sync flag and 0 for the payment value.
                Do While dr.Read
                    _RegistroLoteArquivoCNAB240 = New RegistroLoteArquivoCNAB240BO(BDados)
                    With _RegistroLoteArquivoCNAB240
                        If Not dr.Item("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(dr.Item("Cd_Agencia")) Else .CdAgencia = 0
                        If Not dr.Item("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = CInt(dr.Item("Cd_ArquivoCNAB240")) Else .CdArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(dr.Item("Cd_Banco")) Else .CdBanco = 0
                        If Not dr.Item("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(dr.Item("Cd_Conta")) Else .CdConta = 0
                        If Not dr.Item("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = CInt(dr.Item("Cd_LoteArquivoCNAB240")) Else .CdLoteArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CInt(dr.Item("Cd_Pessoa")) Else .CdPessoa = 0
                        If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                        If Not dr.Item("Dt_Pagamento") Is DBNull.Value Then .DtPagamento = CDate(dr.Item("Dt_Pagamento")) Else .DtPagamento = DateTime.MinValue
                        If Not dr.Item("Dv_Agencia") Is DBNull.Value Then .DvAgencia = CStr(dr.Item("Dv_Agencia")) Else .DvAgencia = String.Empty
                        If Not dr.Item("Dv_AgenciaConta") Is DBNull.Value Then .DvAgenciaConta = CStr(dr.Item("Dv_AgenciaConta")) Else .DvAgenciaConta = String.Empty
                        If Not dr.Item("Dv_Conta") Is DBNull.Value Then .DvConta = CStr(dr.Item("Dv_Conta")) Else .DvConta = String.Empty
                        If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                        ' NoBDFezAtualizacao alone defaults to -1 instead of 0 when the column is
                        ' DBNull, so a row with no value here stays distinguishable from one
                        ' holding 0.
                        If Not dr.Item("No_BDFezAtualizacao") Is DBNull.Value Then .NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao")) Else .NoBDFezAtualizacao = -1
                        If Not dr.Item("No_CamaraCentralizadora") Is DBNull.Value Then .NoCamaraCentralizadora = CInt(dr.Item("No_CamaraCentralizadora")) Else .NoCamaraCentralizadora = 0
                        If Not dr.Item("No_Finalidade") Is DBNull.Value Then .NoFinalidade = CInt(dr.Item("No_Finalidade")) Else .NoFinalidade = 0
                        If Not dr.Item("No_ModoAviso") Is DBNull.Value Then .NoModoAviso = CInt(dr.Item("No_ModoAviso")) Else .NoModoAviso = 0
                        If Not dr.Item("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = CInt(dr.Item("No_RegistroLoteArquivoCNAB240")) Else .NoRegistroLoteArquivoCNAB240 = 0
                        If Not dr.Item("Vl_Pagamento") Is DBNull.Value Then .VlPagamento = CDec(dr.Item("Vl_Pagamento")) Else .VlPagamento = CDec(0.0)
                        If Not dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                    _ListaDeDominios.Add(_RegistroLoteArquivoCNAB240)
                Loop
            Else
                ' A False permission result is raised as an exception rather than returned as an
                ' empty list, so callers can tell a denial from a search with no hits.
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
        Catch ex As Exception
            ' Exceptions, the permission one included, reach the caller only after Finally has
            ' closed the connection and the reader.
            Throw ex
        Finally
            ' The connection is closed before the reader, on success and on failure alike; the
            ' reader is closed only if the DAL actually returned one.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return _ListaDeDominios
    End Function

    ''' <summary>
    ''' Looks up a single row by its four keys. The guard joins the tests with And, so it throws
    ''' only when all four are zero: Obter(0, 0, 0, 0) is rejected while Obter(7, 0, 0, 0) goes on
    ''' to the DAL. Returns Nothing when the reader has no row, and only the first row is read if
    ''' there are more.
    ''' </summary>
    Public Function Obter(ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As RegistroLoteArquivoCNAB240BO
        If (CdArquivoCNAB240 = 0 And CdLoteArquivoCNAB240 = 0 And CdPessoaUsuaria = 0 And NoRegistroLoteArquivoCNAB240 = 0) Then Throw New Exception("Erro na consulta da RegistroLoteArquivoCNAB240, não foi informado o código para pesquisa")
        Dim _dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
        Dim dr As DbDataReader
        Dim _RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO = Nothing
        Try
            BDados.AbrirConexao()
            If (_acessoPermitido("Consultar")) Then
                dr = _dal._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
                If dr.Read Then
                    _RegistroLoteArquivoCNAB240 = New RegistroLoteArquivoCNAB240BO(BDados)
                    With _RegistroLoteArquivoCNAB240
                        If Not dr.Item("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(dr.Item("Cd_Agencia")) Else .CdAgencia = 0
                        If Not dr.Item("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = CInt(dr.Item("Cd_ArquivoCNAB240")) Else .CdArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(dr.Item("Cd_Banco")) Else .CdBanco = 0
                        If Not dr.Item("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(dr.Item("Cd_Conta")) Else .CdConta = 0
                        If Not dr.Item("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = CInt(dr.Item("Cd_LoteArquivoCNAB240")) Else .CdLoteArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CInt(dr.Item("Cd_Pessoa")) Else .CdPessoa = 0
                        If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                        If Not dr.Item("Dt_Pagamento") Is DBNull.Value Then .DtPagamento = CDate(dr.Item("Dt_Pagamento")) Else .DtPagamento = DateTime.MinValue
                        If Not dr.Item("Dv_Agencia") Is DBNull.Value Then .DvAgencia = CStr(dr.Item("Dv_Agencia")) Else .DvAgencia = String.Empty
                        If Not dr.Item("Dv_AgenciaConta") Is DBNull.Value Then .DvAgenciaConta = CStr(dr.Item("Dv_AgenciaConta")) Else .DvAgenciaConta = String.Empty
                        If Not dr.Item("Dv_Conta") Is DBNull.Value Then .DvConta = CStr(dr.Item("Dv_Conta")) Else .DvConta = String.Empty
                        If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                        If Not dr.Item("No_BDFezAtualizacao") Is DBNull.Value Then .NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao")) Else .NoBDFezAtualizacao = -1
                        If Not dr.Item("No_CamaraCentralizadora") Is DBNull.Value Then .NoCamaraCentralizadora = CInt(dr.Item("No_CamaraCentralizadora")) Else .NoCamaraCentralizadora = 0
                        If Not dr.Item("No_Finalidade") Is DBNull.Value Then .NoFinalidade = CInt(dr.Item("No_Finalidade")) Else .NoFinalidade = 0
                        If Not dr.Item("No_ModoAviso") Is DBNull.Value Then .NoModoAviso = CInt(dr.Item("No_ModoAviso")) Else .NoModoAviso = 0
                        If Not dr.Item("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = CInt(dr.Item("No_RegistroLoteArquivoCNAB240")) Else .NoRegistroLoteArquivoCNAB240 = 0
                        If Not dr.Item("Vl_Pagamento") Is DBNull.Value Then .VlPagamento = CDec(dr.Item("Vl_Pagamento")) Else .VlPagamento = CDec(0.0)
                        If Not dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                End If
            Else
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' If the permission lookup throws before the DAL call, dr was never assigned and the
            ' Nothing check skips Close.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return _RegistroLoteArquivoCNAB240
    End Function

    ''' <summary>
    ''' Saves a list atomically: only items whose FoiAtualizado is True are written, and those
    ''' writes either commit together or not at all.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroLoteArquivoCNAB240BO As List(Of RegistroLoteArquivoCNAB240BO))
        Try
            BDados.AbrirConexao()
            ' The permission check runs on its own connection, which is closed before the scope
            ' starts, so the connection reopened inside the scope is the one that can enlist in
            ' the new transaction.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each areg As RegistroLoteArquivoCNAB240BO In RegistroLoteArquivoCNAB240BO
                    ' Each item is pointed at this class's BDados before _salvar, so the save uses
                    ' the connection opened inside the scope; untouched items are skipped without
                    ' any database call.
                    If areg.FoiAtualizado Then areg.DefinirBDados(BDados) : areg._salvar()
                Next
                ' Reached only if every _salvar returned normally; an exception skips it, and
                ' disposing the scope at End Using then rolls the whole batch back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on every path, including after the scope has already ended.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item overload. Unlike the list version it does not test FoiAtualizado, so _salvar is
    ''' called whatever that flag holds, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RegistroLoteArquivoCNAB240BO.DefinirBDados(BDados)
                RegistroLoteArquivoCNAB240BO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the Alterar permission, not Incluir, and returns an empty BO already bound to
    ''' BDados. The connection is opened only for the check, and Finally closes it after the new
    ''' object has been produced.
    ''' </summary>
    Public Function Novo() As RegistroLoteArquivoCNAB240BO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New RegistroLoteArquivoCNAB240BO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one BO on the connection opened here, without a TransactionScope, and returns
    ''' whatever Int32 _incluir produces; Finally closes the connection after that value is
    ''' obtained.
    ''' </summary>
    Public Function Incluir(ByRef RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            RegistroLoteArquivoCNAB240.DefinirBDados(BDados)
            Return RegistroLoteArquivoCNAB240._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO directly on the open connection. No TransactionScope is created here, so any
    ''' transaction around _alterar comes from the BO itself or from an ambient scope of the caller.
    ''' </summary>
    Public Sub Alterar(ByRef RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            RegistroLoteArquivoCNAB240.DefinirBDados(BDados)
            RegistroLoteArquivoCNAB240._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction: either all _excluir calls commit
    ''' or, if one throws, Complete is skipped and the deletes roll back together. Unlike the list
    ''' Salvar, no FoiAtualizado filter applies.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroLoteArquivoCNAB240BO As List(Of RegistroLoteArquivoCNAB240BO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each areg As RegistroLoteArquivoCNAB240BO In RegistroLoteArquivoCNAB240BO
                    areg.DefinirBDados(BDados)
                    areg._excluir()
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
    ''' Single-item delete with the same split as the list overload: permission on one connection,
    ''' then a fresh connection inside a RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef RegistroLoteArquivoCNAB240BO As RegistroLoteArquivoCNAB240BO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                RegistroLoteArquivoCNAB240BO.DefinirBDados(BDados)
                RegistroLoteArquivoCNAB240BO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Metodos Friend "

    ''' <summary>
    ''' Friend counterpart of Consultar that neither opens nor closes BDados, so it runs on a
    ''' connection, and inside any transaction, that the caller already holds; the caller opens
    ''' BDados first and closes it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdArquivoCNAB240 As Int32 = 0, Optional ByVal CdLoteArquivoCNAB240 As Int32 = 0, Optional ByVal CdPessoaUsuaria As Int32 = 0, Optional ByVal NoRegistroLoteArquivoCNAB240 As Int32 = 0) As List(Of RegistroLoteArquivoCNAB240BO)
        Dim _dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
        Dim dr As DbDataReader = Nothing
        Dim _ListaDeDominios As New List(Of RegistroLoteArquivoCNAB240BO)
        Dim _RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO
        Try
            If (_acessoPermitido("Consultar")) Then
                dr = _dal._consultar(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
                Do While dr.Read
                    _RegistroLoteArquivoCNAB240 = New RegistroLoteArquivoCNAB240BO(BDados)
                    With _RegistroLoteArquivoCNAB240
                        If Not dr.Item("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(dr.Item("Cd_Agencia")) Else .CdAgencia = 0
                        If Not dr.Item("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = CInt(dr.Item("Cd_ArquivoCNAB240")) Else .CdArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(dr.Item("Cd_Banco")) Else .CdBanco = 0
                        If Not dr.Item("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(dr.Item("Cd_Conta")) Else .CdConta = 0
                        If Not dr.Item("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = CInt(dr.Item("Cd_LoteArquivoCNAB240")) Else .CdLoteArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CInt(dr.Item("Cd_Pessoa")) Else .CdPessoa = 0
                        If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                        If Not dr.Item("Dt_Pagamento") Is DBNull.Value Then .DtPagamento = CDate(dr.Item("Dt_Pagamento")) Else .DtPagamento = DateTime.MinValue
                        If Not dr.Item("Dv_Agencia") Is DBNull.Value Then .DvAgencia = CStr(dr.Item("Dv_Agencia")) Else .DvAgencia = String.Empty
                        If Not dr.Item("Dv_AgenciaConta") Is DBNull.Value Then .DvAgenciaConta = CStr(dr.Item("Dv_AgenciaConta")) Else .DvAgenciaConta = String.Empty
                        If Not dr.Item("Dv_Conta") Is DBNull.Value Then .DvConta = CStr(dr.Item("Dv_Conta")) Else .DvConta = String.Empty
                        If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                        If Not dr.Item("No_BDFezAtualizacao") Is DBNull.Value Then .NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao")) Else .NoBDFezAtualizacao = -1
                        If Not dr.Item("No_CamaraCentralizadora") Is DBNull.Value Then .NoCamaraCentralizadora = CInt(dr.Item("No_CamaraCentralizadora")) Else .NoCamaraCentralizadora = 0
                        If Not dr.Item("No_Finalidade") Is DBNull.Value Then .NoFinalidade = CInt(dr.Item("No_Finalidade")) Else .NoFinalidade = 0
                        If Not dr.Item("No_ModoAviso") Is DBNull.Value Then .NoModoAviso = CInt(dr.Item("No_ModoAviso")) Else .NoModoAviso = 0
                        If Not dr.Item("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = CInt(dr.Item("No_RegistroLoteArquivoCNAB240")) Else .NoRegistroLoteArquivoCNAB240 = 0
                        If Not dr.Item("Vl_Pagamento") Is DBNull.Value Then .VlPagamento = CDec(dr.Item("Vl_Pagamento")) Else .VlPagamento = CDec(0.0)
                        If Not dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                    _ListaDeDominios.Add(_RegistroLoteArquivoCNAB240)
                Loop
            Else
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is released here; the connection stays open for the caller.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return _ListaDeDominios
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same all-zero guard, the same DBNull defaults and the
    ''' same single-row read, but with no opening or closing of the connection.
    ''' </summary>
    Friend Function _obter(ByRef CdArquivoCNAB240 As Int32, ByRef CdLoteArquivoCNAB240 As Int32, ByRef CdPessoaUsuaria As Int32, ByRef NoRegistroLoteArquivoCNAB240 As Int32) As RegistroLoteArquivoCNAB240BO
        If (CdArquivoCNAB240 = 0 And CdLoteArquivoCNAB240 = 0 And CdPessoaUsuaria = 0 And NoRegistroLoteArquivoCNAB240 = 0) Then Throw New Exception("Erro na consulta da RegistroLoteArquivoCNAB240, não foi informado o código para pesquisa")
        Dim _dal As IRegistroLoteArquivoCNAB240DAL = FabricaDeDados.FabricarRegistroLoteArquivoCNAB240DAL
        Dim dr As DbDataReader = Nothing
        Dim _RegistroLoteArquivoCNAB240 As RegistroLoteArquivoCNAB240BO = Nothing
        Try
            If (_acessoPermitido("Consultar")) Then
                dr = _dal._obter(BDados, CdArquivoCNAB240, CdLoteArquivoCNAB240, CdPessoaUsuaria, NoRegistroLoteArquivoCNAB240)
                If dr.Read Then
                    _RegistroLoteArquivoCNAB240 = New RegistroLoteArquivoCNAB240BO(BDados)
                    With _RegistroLoteArquivoCNAB240
                        If Not dr.Item("Cd_Agencia") Is DBNull.Value Then .CdAgencia = CInt(dr.Item("Cd_Agencia")) Else .CdAgencia = 0
                        If Not dr.Item("Cd_ArquivoCNAB240") Is DBNull.Value Then .CdArquivoCNAB240 = CInt(dr.Item("Cd_ArquivoCNAB240")) Else .CdArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Banco") Is DBNull.Value Then .CdBanco = CInt(dr.Item("Cd_Banco")) Else .CdBanco = 0
                        If Not dr.Item("Cd_Conta") Is DBNull.Value Then .CdConta = CInt(dr.Item("Cd_Conta")) Else .CdConta = 0
                        If Not dr.Item("Cd_LoteArquivoCNAB240") Is DBNull.Value Then .CdLoteArquivoCNAB240 = CInt(dr.Item("Cd_LoteArquivoCNAB240")) Else .CdLoteArquivoCNAB240 = 0
                        If Not dr.Item("Cd_Pessoa") Is DBNull.Value Then .CdPessoa = CInt(dr.Item("Cd_Pessoa")) Else .CdPessoa = 0
                        If Not dr.Item("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(dr.Item("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                        If Not dr.Item("Dt_Pagamento") Is DBNull.Value Then .DtPagamento = CDate(dr.Item("Dt_Pagamento")) Else .DtPagamento = DateTime.MinValue
                        If Not dr.Item("Dv_Agencia") Is DBNull.Value Then .DvAgencia = CStr(dr.Item("Dv_Agencia")) Else .DvAgencia = String.Empty
                        If Not dr.Item("Dv_AgenciaConta") Is DBNull.Value Then .DvAgenciaConta = CStr(dr.Item("Dv_AgenciaConta")) Else .DvAgenciaConta = String.Empty
                        If Not dr.Item("Dv_Conta") Is DBNull.Value Then .DvConta = CStr(dr.Item("Dv_Conta")) Else .DvConta = String.Empty
                        If Not dr.Item("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(dr.Item("Ic_Sincronizado")) Else .IcSincronizado = False
                        If Not dr.Item("No_BDFezAtualizacao") Is DBNull.Value Then .NoBDFezAtualizacao = CInt(dr.Item("No_BDFezAtualizacao")) Else .NoBDFezAtualizacao = -1
                        If Not dr.Item("No_CamaraCentralizadora") Is DBNull.Value Then .NoCamaraCentralizadora = CInt(dr.Item("No_CamaraCentralizadora")) Else .NoCamaraCentralizadora = 0
                        If Not dr.Item("No_Finalidade") Is DBNull.Value Then .NoFinalidade = CInt(dr.Item("No_Finalidade")) Else .NoFinalidade = 0
                        If Not dr.Item("No_ModoAviso") Is DBNull.Value Then .NoModoAviso = CInt(dr.Item("No_ModoAviso")) Else .NoModoAviso = 0
                        If Not dr.Item("No_RegistroLoteArquivoCNAB240") Is DBNull.Value Then .NoRegistroLoteArquivoCNAB240 = CInt(dr.Item("No_RegistroLoteArquivoCNAB240")) Else .NoRegistroLoteArquivoCNAB240 = 0
                        If Not dr.Item("Vl_Pagamento") Is DBNull.Value Then .VlPagamento = CDec(dr.Item("Vl_Pagamento")) Else .VlPagamento = CDec(0.0)
                        If Not dr.Item("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(dr.Item("No_CheckSum")) Else .NoCheckSum = 0
                    End With
                End If
            Else
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return _RegistroLoteArquivoCNAB240
    End Function

#End Region

#Region " Metodos Privado "
    ''' <summary>
    ''' Resolves the current user through Contexto._obterUsuario with this instance's usuarioVO and
    ''' BDados, which the public methods call only after opening the connection. Each of the five
    ''' known method names yields True and any other name throws, so a misspelled name from a caller
    ''' fails with an exception instead of quietly returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim permitido As Boolean = False
        Dim user As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : permitido = True
            Case "Incluir" : permitido = True
            Case "Alterar" : permitido = True
            Case "Excluir" : permitido = True
            Case "Imprimir" : permitido = True
            ' The rejected name is embedded in the message, so a caller passing an unknown name
            ' sees that exact name in the error.
            Case Else : Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select

        Return permitido
    End Function

#End Region

#End Region

End Class
