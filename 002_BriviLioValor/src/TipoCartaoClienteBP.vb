' Business-layer entry point for client card-type records. It reads rows through a data-access
' object from FabricaDeDados, maps each row into a TipoCartaoClienteBO, and hands writes to the
' BO's own _salvar, _incluir, _alterar and _excluir. Public methods open the shared BancoDeDados
' connection, run _acessoPermitido, do their work and close the connection in Finally. The Friend
' _consultar and _obter never open or close the connection, so a caller that already holds it open
' can reuse it. List and single saves and deletes run inside a new TransactionScope, and each BO
' is given this instance's BancoDeDados before it writes.
Imports BriviLio.Valor.Comum
Imports System.Transactions

''' <summary>
''' Holds one BancoDeDados and one UsuarioVO for its whole lifetime, and every method routes through
''' these two fields, so an instance is tied to a single module database and a single user.
''' </summary>
Public Class TipoCartaoClienteBP

#Region "[ Atributos ]"
    ''' <summary>
    ''' Connection wrapper used by every query, permission check and write in this class, and passed
    ''' to each BO built or saved here; only the constructors assign it.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region "[ Construtores ]"
    ''' <summary>
    ''' Always throws ContrutorBPSemModuloException, so callers must use an overload that supplies a
    ''' module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCartaoClienteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a new BancoDeDados for the given module, with an empty string as its second argument.
    ''' Only the eleven listed modules have a case; for any other module value no case matches and
    ''' _BDados stays Nothing, so the first AbrirConexao would raise a NullReferenceException. The
    ''' user is stored whatever the module.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BackOffice
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BackOffice, "")
            Case Enumerador.ModuloSistema.Ouvidoria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ouvidoria, "")
            Case Enumerador.ModuloSistema.BrokerOffShore
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BrokerOffShore, "")
            Case Enumerador.ModuloSistema.EngenhariaFinanceira
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EngenhariaFinanceira, "")
            Case Enumerador.ModuloSistema.Tagview
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Tagview, "")
            Case Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.OFX, "")
            Case Enumerador.ModuloSistema.Contabil
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.PontoVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoVenda, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados that another class already holds, so that class can call the Friend
    ''' methods below on a connection it opened itself.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "[ Métodos ]"
    '****************************************************************
    '* Métodos públicos
    '****************************************************************
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoTipoCartaoCliente(ByVal DsAndamento As String)

    ''' <summary>
    ''' Returns one BO per row that the DAL's _consultar yields for CdTipoCartao; the default 0 is
    ''' passed to the DAL unchanged, and the DAL decides what it selects. A reader with no rows
    ''' gives an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoCartao As Integer = 0) As List(Of TipoCartaoClienteBO)
        Dim TipoCartaoClienteDAL As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL
        Dim DrTipoCartaoCliente As Common.DbDataReader = Nothing
        Dim ListaTipoCartaoClienteBO As New List(Of TipoCartaoClienteBO)
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO

        Try
            ' The connection is opened before the permission check because _acessoPermitido looks
            ' the user up through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The reader is walked to its end while the connection is open, and each column is
            ' tested against DBNull before it is assigned.
            DrTipoCartaoCliente = TipoCartaoClienteDAL._consultar(BDados, CdTipoCartao)
            While DrTipoCartaoCliente.Read()
                ' Each BO gets BDados so it can later act on the same database.
                TipoCartaoClienteBO = New TipoCartaoClienteBO(BDados)

                With TipoCartaoClienteBO
                    ' NULL columns map to fixed defaults: the three codes and the two No_ text
                    ' columns to Nothing, Ic_Sincronizado to False, the two Nm_ names to
                    ' String.Empty and No_CheckSum to 0. For example, a row with Nm_Cliente NULL
                    ' and No_CheckSum NULL gives NmCliente "" and NoCheckSum 0.
                    If Not DrTipoCartaoCliente("Cd_Cliente") Is DBNull.Value Then
                        ' The reader returns an Object, which is converted to the property's type
                        ' on assignment; a column whose type cannot convert raises an exception
                        ' that ends the whole query.
                        .CdCliente = DrTipoCartaoCliente("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrTipoCartaoCliente("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_TipoCartao") Is DBNull.Value Then
                        .CdTipoCartao = DrTipoCartaoCliente("Cd_TipoCartao")
                    Else
                        .CdTipoCartao = Nothing
                    End If
                    ' A NULL here reads as not synchronized, False, rather than Nothing.
                    If Not DrTipoCartaoCliente("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrTipoCartaoCliente("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DrTipoCartaoCliente("No_Estabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = DrTipoCartaoCliente("No_Estabelecimento")
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not DrTipoCartaoCliente("No_ProcedimentoAutorizacao") Is DBNull.Value Then
                        .NoProcedimentoAutorizacao = DrTipoCartaoCliente("No_ProcedimentoAutorizacao")
                    Else
                        .NoProcedimentoAutorizacao = Nothing
                    End If
                    ' Names fall back to String.Empty, so callers can use them without a null
                    ' check.
                    If Not DrTipoCartaoCliente("Nm_Cliente") Is DBNull.Value Then
                        .NmCliente = DrTipoCartaoCliente("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("Nm_EmpresaUsuaria") Is DBNull.Value Then
                        .NmEmpresaUsuaria = DrTipoCartaoCliente("Nm_EmpresaUsuaria")
                    Else
                        .NmEmpresaUsuaria = String.Empty
                    End If
                    ' A NULL checksum becomes 0.
                    If Not DrTipoCartaoCliente("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrTipoCartaoCliente("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ' Rows are added in the order the reader returns them.
                ListaTipoCartaoClienteBO.Add(TipoCartaoClienteBO)
            End While
        Catch exp As Exception
            Throw exp
        Finally
            ' Finally runs on success and on error, so the connection is closed even if the
            ' permission check or a column read throws.
            BDados.FecharConexao()
            ' The reader is still Nothing if an exception came before the DAL call, hence the
            ' guard.
            If Not DrTipoCartaoCliente Is Nothing Then DrTipoCartaoCliente.Close()
        End Try

        Return ListaTipoCartaoClienteBO
    End Function

    ''' <summary>
    ''' Returns the one BO for CdTipoCartao, or Nothing when the reader has no rows. Only the first
    ''' row is read, and any further rows are ignored.
    ''' </summary>
    Public Function Obter(ByRef CdTipoCartao As Integer) As TipoCartaoClienteBO
        ' A code of 0 is refused before any connection is opened, since it does not name one
        ' record.
        If CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da TipoCartaoCliente, não foi informado o código para pesquisa")
        End If

        Dim TipoCartaoClienteDAL As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL
        Dim DrTipoCartaoCliente As Common.DbDataReader
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The DAL's _obter is used here rather than its _consultar.
            DrTipoCartaoCliente = TipoCartaoClienteDAL._obter(BDados, CdTipoCartao)
            ' If instead of While, so at most one BO is built.
            If DrTipoCartaoCliente.Read() Then
                TipoCartaoClienteBO = New TipoCartaoClienteBO(BDados)

                With TipoCartaoClienteBO
                    ' Same NULL-to-default mapping as Consultar; a column added to one mapping
                    ' must be added to all four copies in this class.
                    If Not DrTipoCartaoCliente("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = DrTipoCartaoCliente("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrTipoCartaoCliente("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_TipoCartao") Is DBNull.Value Then
                        .CdTipoCartao = DrTipoCartaoCliente("Cd_TipoCartao")
                    Else
                        .CdTipoCartao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrTipoCartaoCliente("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DrTipoCartaoCliente("No_Estabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = DrTipoCartaoCliente("No_Estabelecimento")
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not DrTipoCartaoCliente("No_ProcedimentoAutorizacao") Is DBNull.Value Then
                        .NoProcedimentoAutorizacao = DrTipoCartaoCliente("No_ProcedimentoAutorizacao")
                    Else
                        .NoProcedimentoAutorizacao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Nm_Cliente") Is DBNull.Value Then
                        .NmCliente = DrTipoCartaoCliente("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("Nm_EmpresaUsuaria") Is DBNull.Value Then
                        .NmEmpresaUsuaria = DrTipoCartaoCliente("Nm_EmpresaUsuaria")
                    Else
                        .NmEmpresaUsuaria = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrTipoCartaoCliente("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
            If Not DrTipoCartaoCliente Is Nothing Then DrTipoCartaoCliente.Close()
        End Try

        ' Nothing signals that no row matched the code.
        Return TipoCartaoClienteBO
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection: the caller must
    ''' have BDados open and must close it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoCartao As Integer = 0) As List(Of TipoCartaoClienteBO)
        Dim TipoCartaoClienteDAL As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL
        Dim DrTipoCartaoCliente As Common.DbDataReader = Nothing
        Dim ListaTipoCartaoClienteBO As New List(Of TipoCartaoClienteBO)
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO

        Try
            ' The permission check still runs, on the connection the caller opened.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ' The same DAL call as Consultar, so both return the same rows for the same code.
            DrTipoCartaoCliente = TipoCartaoClienteDAL._consultar(BDados, CdTipoCartao)
            While DrTipoCartaoCliente.Read()
                TipoCartaoClienteBO = New TipoCartaoClienteBO(BDados)

                With TipoCartaoClienteBO
                    ' Same NULL-to-default mapping as Consultar.
                    If Not DrTipoCartaoCliente("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = DrTipoCartaoCliente("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrTipoCartaoCliente("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_TipoCartao") Is DBNull.Value Then
                        .CdTipoCartao = DrTipoCartaoCliente("Cd_TipoCartao")
                    Else
                        .CdTipoCartao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrTipoCartaoCliente("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DrTipoCartaoCliente("No_Estabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = DrTipoCartaoCliente("No_Estabelecimento")
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not DrTipoCartaoCliente("No_ProcedimentoAutorizacao") Is DBNull.Value Then
                        .NoProcedimentoAutorizacao = DrTipoCartaoCliente("No_ProcedimentoAutorizacao")
                    Else
                        .NoProcedimentoAutorizacao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Nm_Cliente") Is DBNull.Value Then
                        .NmCliente = DrTipoCartaoCliente("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("Nm_EmpresaUsuaria") Is DBNull.Value Then
                        .NmEmpresaUsuaria = DrTipoCartaoCliente("Nm_EmpresaUsuaria")
                    Else
                        .NmEmpresaUsuaria = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrTipoCartaoCliente("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaTipoCartaoClienteBO.Add(TipoCartaoClienteBO)
            End While
        Catch exp As Exception
            Throw exp
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If Not DrTipoCartaoCliente Is Nothing Then DrTipoCartaoCliente.Close()
        End Try

        Return ListaTipoCartaoClienteBO
    End Function

    ''' <summary>
    ''' Counterpart of Obter with the same zero-code rule and single-row read, for callers that keep
    ''' BDados open across several calls.
    ''' </summary>
    Friend Function _obter(ByRef CdTipoCartao As Integer) As TipoCartaoClienteBO
        ' Zero is refused before the permission check, as in Obter.
        If CdTipoCartao = 0 Then
            Throw New Exception("Erro na consulta da TipoCartaoCliente, não foi informado o código para pesquisa")
        End If

        Dim TipoCartaoClienteDAL As ITipoCartaoClienteDAL = FabricaDeDados.FabricarTipoCartaoClienteDAL
        Dim DrTipoCartaoCliente As Common.DbDataReader
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DrTipoCartaoCliente = TipoCartaoClienteDAL._obter(BDados, CdTipoCartao)
            ' At most one row is read.
            If DrTipoCartaoCliente.Read() Then
                TipoCartaoClienteBO = New TipoCartaoClienteBO(BDados)

                With TipoCartaoClienteBO
                    ' Same NULL-to-default mapping as Obter.
                    If Not DrTipoCartaoCliente("Cd_Cliente") Is DBNull.Value Then
                        .CdCliente = DrTipoCartaoCliente("Cd_Cliente")
                    Else
                        .CdCliente = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = DrTipoCartaoCliente("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Cd_TipoCartao") Is DBNull.Value Then
                        .CdTipoCartao = DrTipoCartaoCliente("Cd_TipoCartao")
                    Else
                        .CdTipoCartao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = DrTipoCartaoCliente("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not DrTipoCartaoCliente("No_Estabelecimento") Is DBNull.Value Then
                        .NoEstabelecimento = DrTipoCartaoCliente("No_Estabelecimento")
                    Else
                        .NoEstabelecimento = Nothing
                    End If
                    If Not DrTipoCartaoCliente("No_ProcedimentoAutorizacao") Is DBNull.Value Then
                        .NoProcedimentoAutorizacao = DrTipoCartaoCliente("No_ProcedimentoAutorizacao")
                    Else
                        .NoProcedimentoAutorizacao = Nothing
                    End If
                    If Not DrTipoCartaoCliente("Nm_Cliente") Is DBNull.Value Then
                        .NmCliente = DrTipoCartaoCliente("Nm_Cliente")
                    Else
                        .NmCliente = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("Nm_EmpresaUsuaria") Is DBNull.Value Then
                        .NmEmpresaUsuaria = DrTipoCartaoCliente("Nm_EmpresaUsuaria")
                    Else
                        .NmEmpresaUsuaria = String.Empty
                    End If
                    If Not DrTipoCartaoCliente("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = DrTipoCartaoCliente("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch exp As Exception
            Throw exp
        Finally
            ' The connection is left open for the caller.
            If Not DrTipoCartaoCliente Is Nothing Then DrTipoCartaoCliente.Close()
        End Try

        Return TipoCartaoClienteBO
    End Function

    ''' <summary>
    ''' Saves only the BOs in the list whose FoiAtualizado returns True, all in one new transaction:
    ''' if any _salvar throws, Complete is never reached, and disposing the scope rolls back every
    ''' save already made in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaoClienteBO As List(Of TipoCartaoClienteBO))
        Try
            BDados.AbrirConexao()
            ' The check runs on its own connection, which is closed before the scope starts.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' The connection is reopened inside the scope so that, with providers that enlist
            ' automatically, it joins this transaction. RequiresNew starts a transaction separate
            ' from any ambient one the caller has, so these saves commit or roll back on their
            ' own.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each LinhaTipoCartaoCliente As TipoCartaoClienteBO In TipoCartaoClienteBO
                    ' Unchanged rows are skipped. A list with no updated rows, or an empty list,
                    ' simply completes an empty transaction.
                    If LinhaTipoCartaoCliente.FoiAtualizado() Then
                        ' Each BO is pointed at this instance's BDados so its write runs on the
                        ' connection opened inside the scope.
                        LinhaTipoCartaoCliente.DefinirBDados(BDados)
                        LinhaTipoCartaoCliente._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the scope is disposed at End Using; without
                ' it every write in the scope is rolled back.
                Scope.Complete()
            End Using
        Catch exp As Exception
            Throw exp
        Finally
            ' Also runs after a rollback, so the connection never stays open.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record save with the same close, reopen and RequiresNew sequence as the list
    ''' overload. FoiAtualizado is not consulted, so _salvar always runs.
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaoClienteBO As TipoCartaoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO must use this instance's connection so its write joins the scope.
                TipoCartaoClienteBO.DefinirBDados(BDados)
                TipoCartaoClienteBO._salvar()
                Scope.Complete()
            End Using
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a blank BO bound to BDados once the Alterar check passes; nothing is written to the
    ''' database, and the connection is opened only for that check.
    ''' </summary>
    Public Function Novo() As TipoCartaoClienteBO
        Dim TipoCartaoClienteBO As TipoCartaoClienteBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TipoCartaoClienteBO = New TipoCartaoClienteBO(BDados)
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
        Return TipoCartaoClienteBO
    End Function

    ''' <summary>
    ''' Inserts one record with no TransactionScope of its own and returns the Integer that the BO's
    ''' _incluir returns. Finally closes the connection after that value is computed and before it
    ''' reaches the caller.
    ''' </summary>
    Public Function Incluir(ByRef TipoCartaoCliente As TipoCartaoClienteBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            TipoCartaoCliente.DefinirBDados(BDados)
            Return TipoCartaoCliente._incluir()
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through the BO's _alterar with no TransactionScope of its own, so it
    ''' joins the caller's ambient transaction when the caller has one.
    ''' </summary>
    Public Sub Alterar(ByRef TipoCartaoCliente As TipoCartaoClienteBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            TipoCartaoCliente.DefinirBDados(BDados)
            TipoCartaoCliente._alterar()
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list inside one new transaction, so a failure on any record rolls
    ''' back the deletions already made in the batch. Unlike the list save, there is no
    ''' FoiAtualizado filter: every element is deleted.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaoClienteBO As List(Of TipoCartaoClienteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' The connection is closed after the check and reopened inside the scope so that it
            ' takes part in the transaction.
            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each RegistroExcluir As TipoCartaoClienteBO In TipoCartaoClienteBO
                    RegistroExcluir.DefinirBDados(BDados)
                    RegistroExcluir._excluir()
                Next
                ' Without Complete, disposing the scope rolls back every deletion in the batch.
                Scope.Complete()
            End Using
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete with the same close, reopen and RequiresNew sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaoClienteBO As TipoCartaoClienteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using Scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoCartaoClienteBO.DefinirBDados(BDados)
                TipoCartaoClienteBO._excluir()
                Scope.Complete()
            End Using
        Catch exp As Exception
            Throw exp
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    '****************************************************************
    '* Métodos privados
    '****************************************************************
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Returns True for the five names in the Select Case and throws ErroGenericoException for
        ' any other string, so it never returns False. Contexto._obterUsuario runs with BDados
        ' before the name is matched, so the connection must already be open, and an error in that
        ' lookup surfaces before any name is checked.
        Dim IcAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            ' Matched exactly as spelled here.
            Case "Impremir"
                IcAcessoPermitido = True
            Case Else
                ' The operation name is built into the message: for an unknown name X the text
                ' reads "O usuário não tem permissão para modulo  : X procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcAcessoPermitido
    End Function
#End Region

End Class
