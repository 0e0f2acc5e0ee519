' Business-layer gateway for company-user parameter records and for reloading the IBPT tax table,
' built around one BancoDeDados connection chosen per system module. Public read and write methods
' each open that connection, run the access check, call the data layer from FabricaDeDados or the
' business object, and close the connection in Finally. The Friend variants skip opening and
' closing so callers that already hold an open connection or transaction can reuse it.
' AtualizarImpostoIBPT switches the connection to a dedicated update login, rebuilds the tax table
' inside one transaction, then restores the saved connection string through the two private string
' fields.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ParametroEmpresaUsuariaBP

    ''' <summary>
    ''' Connection shared by every method here and handed to each business object through its
    ''' constructor or DefinirBDados, so all work of one call runs on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Blocks construction without a module, so no instance can exist with a BancoDeDados that was
    ''' never chosen.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroEmpresaUsuariaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Picks the BancoDeDados for the given module; a module not listed in the Select leaves
    ''' _BDados as Nothing, and any later call that opens the connection would then fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BriviLioEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioEstoque, "")
            Case Enumerador.ModuloSistema.BriviLioERP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioERP, "")
            Case Enumerador.ModuloSistema.BriviLioOrdemDeServico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioOrdemDeServico, "")
            Case Enumerador.ModuloSistema.ValorFinanceiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorFinanceiro, "")
            Case Enumerador.ModuloSistema.BriviLioWeb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioWeb, "")
            Case Enumerador.ModuloSistema.BriviLioBoleto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioBoleto, "")
            Case Enumerador.ModuloSistema.BriviLioModuloFiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioModuloFiscal, "")
            Case Enumerador.ModuloSistema.BriviLioNuvem
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BriviLioNuvem, "")
            Case Enumerador.ModuloSistema.ValorAgro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorAgro, "")
            Case Enumerador.ModuloSistema.ValorContador
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ValorContador, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets other code in the assembly share its own BancoDeDados, so this class's Friend methods
    ''' run on a connection or transaction the caller already manages.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoParametroEmpresaUsuaria(ByVal DsAndamento As String)

    ''' <summary>
    ''' Every filter is optional, with 0, empty string, Nothing and -1 as defaults, and all of them
    ''' are passed unchanged to the data layer, which decides how they narrow the query. The method
    ''' returns an empty list when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdParametroEmpresaUsuaria As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdTipoParametroEmpresaUsuaria As Integer = 0,
                              Optional ByVal DsValorParametroEmpresaUsuaria As String = "",
                              Optional ByVal DtFinalVigencia As Date = Nothing,
                              Optional ByVal DtInicioVigencia As Date = Nothing,
                              Optional DsParametroEmpresaUsuaria As String = "",
                              Optional ByVal IcAtivo As Integer = -1
                              ) As List(Of ParametroEmpresaUsuariaBO)
        Dim DAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim ListaParametroEmpresaUsuariaBO As New List(Of ParametroEmpresaUsuariaBO)
        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through this same connection.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = DAL._consultar(BDados, CdParametroEmpresaUsuaria, CdPessoaUsuaria, CdTipoParametroEmpresaUsuaria, DsValorParametroEmpresaUsuaria, DtFinalVigencia, DtInicioVigencia, DsParametroEmpresaUsuaria, IcAtivo)
            While dtrResultado.Read
                ' Each row becomes a business object bound to this BDados, so the returned objects
                ' can later be saved or deleted through the same connection.
                Dim ParametroEmpresaUsuaria As New ParametroEmpresaUsuariaBO(BDados)
                With ParametroEmpresaUsuaria
                    ' DBNull columns map to 0 for codes and checksum, String.Empty for the value,
                    ' and Nothing for dates, so callers never see DBNull.
                    If dtrResultado("Cd_ParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdParametroEmpresaUsuaria = dtrResultado("Cd_ParametroEmpresaUsuaria") Else .CdParametroEmpresaUsuaria = 0
                    If dtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultado("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdTipoParametroEmpresaUsuaria = dtrResultado("Cd_TipoParametroEmpresaUsuaria") Else .CdTipoParametroEmpresaUsuaria = 0
                    If dtrResultado("Ds_ValorParametroEmpresaUsuaria") IsNot DBNull.Value Then .DsValorParametroEmpresaUsuaria = dtrResultado("Ds_ValorParametroEmpresaUsuaria") Else .DsValorParametroEmpresaUsuaria = String.Empty
                    If dtrResultado("Dt_FinalVigencia") IsNot DBNull.Value Then .DtFinalVigencia = dtrResultado("Dt_FinalVigencia") Else .DtFinalVigencia = Nothing
                    If dtrResultado("Dt_InicioVigencia") IsNot DBNull.Value Then .DtInicioVigencia = dtrResultado("Dt_InicioVigencia") Else .DtInicioVigencia = Nothing
                    If dtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaParametroEmpresaUsuariaBO.Add(ParametroEmpresaUsuaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block runs on success and on failure, so the connection is released even
            ' when the access check or the reader throws.
            BDados.FecharConexao()
            If dtrResultado IsNot Nothing Then dtrResultado.Close()
        End Try
        Return ListaParametroEmpresaUsuariaBO
    End Function

    ''' <summary>
    ''' A code of 0 throws before any database work. When no row matches, the method returns Nothing
    ''' rather than throwing, so callers must test the result.
    ''' </summary>
    Public Function Obter(ByRef CdParametroEmpresaUsuaria As Integer) As ParametroEmpresaUsuariaBO
        If CdParametroEmpresaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroEmpresaUsuaria, não foi informado o código para pesquisa")
        Dim DAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim ParametroEmpresaUsuaria As ParametroEmpresaUsuariaBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrResultado = DAL._obter(BDados, CdParametroEmpresaUsuaria)
            ' Only the first row is read; the code is treated as a key.
            If dtrResultado.Read Then
                ParametroEmpresaUsuaria = New ParametroEmpresaUsuariaBO(BDados)
                With ParametroEmpresaUsuaria
                    If dtrResultado("Cd_ParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdParametroEmpresaUsuaria = dtrResultado("Cd_ParametroEmpresaUsuaria") Else .CdParametroEmpresaUsuaria = 0
                    If dtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultado("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdTipoParametroEmpresaUsuaria = dtrResultado("Cd_TipoParametroEmpresaUsuaria") Else .CdTipoParametroEmpresaUsuaria = 0
                    If dtrResultado("Ds_ValorParametroEmpresaUsuaria") IsNot DBNull.Value Then .DsValorParametroEmpresaUsuaria = dtrResultado("Ds_ValorParametroEmpresaUsuaria") Else .DsValorParametroEmpresaUsuaria = String.Empty
                    If dtrResultado("Dt_FinalVigencia") IsNot DBNull.Value Then .DtFinalVigencia = dtrResultado("Dt_FinalVigencia") Else .DtFinalVigencia = Nothing
                    If dtrResultado("Dt_InicioVigencia") IsNot DBNull.Value Then .DtInicioVigencia = dtrResultado("Dt_InicioVigencia") Else .DtInicioVigencia = Nothing
                    If dtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtrResultado IsNot Nothing Then dtrResultado.Close()
        End Try
        Return ParametroEmpresaUsuaria
    End Function

    ''' <summary>
    ''' Same mapping as Consultar but never opens or closes the connection; the caller must already
    ''' have BDados open, and the connection stays open afterwards for the caller's next step.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdParametroEmpresaUsuaria As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdTipoParametroEmpresaUsuaria As Integer = 0,
                              Optional ByVal DsValorParametroEmpresaUsuaria As String = "",
                              Optional ByVal DtFinalVigencia As Date = Nothing,
                              Optional ByVal DtInicioVigencia As Date = Nothing,
                              Optional DsParametroEmpresaUsuaria As String = "",
                              Optional ByVal IcAtivo As Integer = -1
                              ) As List(Of ParametroEmpresaUsuariaBO)
        Dim DAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim ListaParametroEmpresaUsuariaBO As New List(Of ParametroEmpresaUsuariaBO)
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtrResultado = DAL._consultar(BDados, CdParametroEmpresaUsuaria, CdPessoaUsuaria, CdTipoParametroEmpresaUsuaria, DsValorParametroEmpresaUsuaria, DtFinalVigencia, DtInicioVigencia, DsParametroEmpresaUsuaria, IcAtivo)
            While dtrResultado.Read
                Dim ParametroEmpresaUsuaria As New ParametroEmpresaUsuariaBO(BDados)
                With ParametroEmpresaUsuaria
                    If dtrResultado("Cd_ParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdParametroEmpresaUsuaria = dtrResultado("Cd_ParametroEmpresaUsuaria") Else .CdParametroEmpresaUsuaria = 0
                    If dtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultado("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdTipoParametroEmpresaUsuaria = dtrResultado("Cd_TipoParametroEmpresaUsuaria") Else .CdTipoParametroEmpresaUsuaria = 0
                    If dtrResultado("Ds_ValorParametroEmpresaUsuaria") IsNot DBNull.Value Then .DsValorParametroEmpresaUsuaria = dtrResultado("Ds_ValorParametroEmpresaUsuaria") Else .DsValorParametroEmpresaUsuaria = String.Empty
                    If dtrResultado("Dt_FinalVigencia") IsNot DBNull.Value Then .DtFinalVigencia = dtrResultado("Dt_FinalVigencia") Else .DtFinalVigencia = Nothing
                    If dtrResultado("Dt_InicioVigencia") IsNot DBNull.Value Then .DtInicioVigencia = dtrResultado("Dt_InicioVigencia") Else .DtInicioVigencia = Nothing
                    If dtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
                ListaParametroEmpresaUsuariaBO.Add(ParametroEmpresaUsuaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If dtrResultado IsNot Nothing Then dtrResultado.Close()
        End Try
        Return ListaParametroEmpresaUsuariaBO
    End Function

    ''' <summary>
    ''' Friend counterpart of Obter for callers that keep the connection open; the zero-code check
    ''' and the Nothing-on-no-row rule are the same.
    ''' </summary>
    Friend Function _obter(ByRef CdParametroEmpresaUsuaria As Integer) As ParametroEmpresaUsuariaBO
        If CdParametroEmpresaUsuaria = 0 Then Throw New Exception("Erro na consulta da ParametroEmpresaUsuaria, não foi informado o código para pesquisa")
        Dim DAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL
        Dim dtrResultado As Data.Common.DbDataReader = Nothing
        Dim ParametroEmpresaUsuaria As ParametroEmpresaUsuariaBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtrResultado = DAL._obter(BDados, CdParametroEmpresaUsuaria)
            If dtrResultado.Read Then
                ParametroEmpresaUsuaria = New ParametroEmpresaUsuariaBO(BDados)
                With ParametroEmpresaUsuaria
                    If dtrResultado("Cd_ParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdParametroEmpresaUsuaria = dtrResultado("Cd_ParametroEmpresaUsuaria") Else .CdParametroEmpresaUsuaria = 0
                    If dtrResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtrResultado("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtrResultado("Cd_TipoParametroEmpresaUsuaria") IsNot DBNull.Value Then .CdTipoParametroEmpresaUsuaria = dtrResultado("Cd_TipoParametroEmpresaUsuaria") Else .CdTipoParametroEmpresaUsuaria = 0
                    If dtrResultado("Ds_ValorParametroEmpresaUsuaria") IsNot DBNull.Value Then .DsValorParametroEmpresaUsuaria = dtrResultado("Ds_ValorParametroEmpresaUsuaria") Else .DsValorParametroEmpresaUsuaria = String.Empty
                    If dtrResultado("Dt_FinalVigencia") IsNot DBNull.Value Then .DtFinalVigencia = dtrResultado("Dt_FinalVigencia") Else .DtFinalVigencia = Nothing
                    If dtrResultado("Dt_InicioVigencia") IsNot DBNull.Value Then .DtInicioVigencia = dtrResultado("Dt_InicioVigencia") Else .DtInicioVigencia = Nothing
                    If dtrResultado("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtrResultado("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dtrResultado IsNot Nothing Then dtrResultado.Close()
        End Try
        Return ParametroEmpresaUsuaria
    End Function

    ''' <summary>
    ''' Saves a batch as one unit. The access check uses its own short-lived connection, which is
    ''' closed before the TransactionScope starts so that the connection reopened inside the scope
    ''' enlists in it. If any _salvar throws, Complete is skipped and disposing the scope rolls back
    ''' every item in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroEmpresaUsuariaBO As List(Of ParametroEmpresaUsuariaBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ParametroEmpresaUsuaria In ParametroEmpresaUsuariaBO
                    ' Only objects flagged as changed are written; an empty list or a list with no
                    ' changed items commits an empty transaction.
                    If ParametroEmpresaUsuaria.FoiAtualizado Then
                        ' Rebinding the object to this connection keeps its write inside the
                        ' scope, whatever connection it was loaded with.
                        ParametroEmpresaUsuaria.DefinirBDados(BDados)
                        ParametroEmpresaUsuaria._salvar()
                    End If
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
    ''' Single-object form of Salvar, with the same close-then-reopen order so the save enlists in
    ''' the new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroEmpresaUsuariaBO.DefinirBDados(BDados)
                ParametroEmpresaUsuariaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection only to run the "Alterar" access check; the new object carries BDados
    ''' so it can be saved through this instance.
    ''' </summary>
    Public Function Novo() As ParametroEmpresaUsuariaBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Return inside Try still runs Finally, so the connection is closed before the caller
            ' receives the object.
            Return New ParametroEmpresaUsuariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever _incluir yields. There is no TransactionScope here, so the insert is atomic
    ''' only as far as _incluir itself makes it.
    ''' </summary>
    Public Function Incluir(ByRef ParametroEmpresaUsuaria As ParametroEmpresaUsuariaBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ParametroEmpresaUsuaria.DefinirBDados(BDados)
            Return ParametroEmpresaUsuaria._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one object on the open connection without a TransactionScope, unlike Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroEmpresaUsuaria As ParametroEmpresaUsuariaBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParametroEmpresaUsuaria.DefinirBDados(BDados)
            ParametroEmpresaUsuaria._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every object in the list, with no FoiAtualizado filter. All deletes share one scope,
    ''' so one failure rolls back the whole list.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroEmpresaUsuariaBO As List(Of ParametroEmpresaUsuariaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ParametroEmpresaUsuaria In ParametroEmpresaUsuariaBO
                    ParametroEmpresaUsuaria.DefinirBDados(BDados)
                    ParametroEmpresaUsuaria._excluir()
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
    ''' Single-object delete, run in its own RequiresNew transaction after the access check's
    ''' connection has been closed.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroEmpresaUsuariaBO.DefinirBDados(BDados)
                ParametroEmpresaUsuariaBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new ImpostoIBPTBP on each call, sharing this instance's BDados and user, so its
    ''' work runs on the connection and transaction already open here.
    ''' </summary>
    Private Function _impostoIBPTBP() As ImpostoIBPTBP
        Return New ImpostoIBPTBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Raised from the IBPT import loop at roughly every quarter of the input list, so a caller can
    ''' advance a progress indicator.
    ''' </summary>
    Public Event AtualizarAndamento()
    ''' <summary>
    ''' Holds the connection string to restore after the IBPT import; it is built by appending, so
    ''' AtualizarImpostoIBPT clears it in Finally before the next run.
    ''' </summary>
    Private ConnectionStringAtual As String = String.Empty
    ''' <summary>
    ''' Holds the rewritten connection string that uses the update login; it is also built by
    ''' appending and cleared after each import.
    ''' </summary>
    Private ConnectionStringAlterada As String = String.Empty
    ''' <summary>
    ''' Loads the user through Contexto on the open connection. It returns True for the five known
    ''' operation names "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir", and throws for
    ''' any other name. Callers must pass exactly one of these strings.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcesso As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                IcAcesso = True
            Case "Incluir"
                IcAcesso = True
            Case "Alterar"
                IcAcesso = True
            Case "Excluir"
                IcAcesso = True
            Case "Imprimir"
                IcAcesso = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcAcesso
    End Function

    ''' <summary>
    ''' Passes the user code, parameter type and reference date straight to the data layer and
    ''' returns its string. Unlike Consultar and Obter, it runs no access check.
    ''' </summary>
    Public Function ObterValorEmParametroEmpresaUsuaria(ByVal CdPessoaUsuaria As String, ByVal CdTipoParametroEmpresaUsuaria As Integer, ByVal DtReferencia As Date) As String
        Dim DAL As IParametroEmpresaUsuariaDAL = FabricaDeDados.FabricarParametroEmpresaUsuariaDAL
        Try
            BDados.AbrirConexao()
            Return DAL._obterValorEmParametroEmpresaUsuaria(BDados, CdPessoaUsuaria, CdTipoParametroEmpresaUsuaria, DtReferencia)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole IBPT table in one transaction: it deletes every row, inserts each VO with
    ''' a positive CdNCM, updates the given parameter's value, and then calls
    ''' _zerarTabelaIBPTDiesel. The connection first switches to the update login and is restored in
    ''' Finally on every path. The one-hour scope timeout allows large imports to finish.
    ''' </summary>
    Public Sub AtualizarImpostoIBPT(ParametroEmpresaUsuariaBO As ParametroEmpresaUsuariaBO, ListImpostoIBPTVO As List(Of ImpostoIBPTVO))
        ' A single ImpostoIBPTBO is reused for every row, with Limpar clearing the previous row's
        ' values before each fill.
        Dim ImpostoIBPTBO As New ImpostoIBPTBO(BDados)
        Dim QtLinhaCorrente As Integer = 0
        Dim QtLinhasPercentual As Integer = 0

        Try
            ' The connection string must be switched before the scope opens the connection,
            ' because the login is read only when the connection opens.
            _trocarUsuarioDaConexaoParaAtualizarBD(True)

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew, New TimeSpan(1, 0, 0))
                BDados.AbrirConexao()
                _impostoIBPTBP()._apagarTodosRegistroImpostoIBPT()
                ' CInt rounds halves to even. With 10 VOs, 10/4 = 2.5 becomes 2, so the event
                ' fires every 2 rows, 5 times. With 100 VOs it is 25, firing 4 times. With 1 or 2
                ' VOs it is 0, and since the counter is already 1 when compared, no event fires.
                QtLinhasPercentual = CInt(ListImpostoIBPTVO.Count / 4)

                For Each ImpostoIBPTVO In ListImpostoIBPTVO
                    QtLinhaCorrente = QtLinhaCorrente + 1
                    With ImpostoIBPTBO
                        ' Rows with CdNCM of 0 or below are not inserted but still count toward
                        ' progress, so the event timing follows the list size rather than the
                        ' number of inserted rows.
                        If ImpostoIBPTVO.CdNCM > 0 Then
                            .Limpar()
                            .CdUF = 14
                            .CdNCM = ImpostoIBPTVO.CdNCM
                            .NoEx = ImpostoIBPTVO.NoEx
                            .NoTipo = ImpostoIBPTVO.NoTipo
                            .TxAliquotaFederalSeProdutoNacional = ImpostoIBPTVO.TxAliquotaFederalSeProdutoNacional
                            .TxAliquotaFederalSeProdutoImportado = ImpostoIBPTVO.TxAliquotaFederalSeProdutoImportado
                            .TxAliquotaEstadual = ImpostoIBPTVO.TxAliquotaEstadual
                            .TxAliquotaMunicipal = ImpostoIBPTVO.TxAliquotaMunicipal
                            ._incluir()
                        End If
                    End With

                    ' Resetting the counter makes the event repeat every QtLinhasPercentual rows
                    ' instead of firing once.
                    If QtLinhasPercentual = QtLinhaCorrente Then
                        RaiseEvent AtualizarAndamento()
                        QtLinhaCorrente = 0
                    End If
                Next

                ' The parameter update is inside the same scope, so it is committed only if every
                ' insert succeeded.
                With ParametroEmpresaUsuariaBO
                    .DsValorParametroEmpresaUsuaria = "03/04/2021"
                    ._alterar()
                End With

                _impostoIBPTBP._zerarTabelaIBPTDiesel()
                scope.Complete()
            End Using
        Catch ex As Exception
            ' Messages that mention the update login or CREATE LOGIN are replaced with clearer
            ' exceptions; any other error is rethrown as is.
            If ex.Message.IndexOf("sAtualizacao5") > 0 Then
                Throw New Exception("Não existe o usuário sAtualizacao5 no BD ou o mesmo não tem permissão")
            ElseIf ex.Message.IndexOf("CREATE LOGIN") > 0 Then
                Throw New Exception("Erro ao rodar a query da versão 1549 que cria usuários do BD")
            Else
                Throw ex
            End If
        Finally
            BDados.FecharConexao()
            ' Restoring the connection string after closing leaves later calls on this instance
            ' using the original login.
            _trocarUsuarioDaConexaoParaAtualizarBD(False)
            ConnectionStringAtual = String.Empty
            ConnectionStringAlterada = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' The flag is True before an import and False after it. On True, ConnectionStringAtual is
    ''' rebuilt from the live string: with exactly 4 ";"-separated items, the first three are kept
    ''' and the fourth is replaced by a fixed password item plus a 120-second timeout. Otherwise the
    ''' whole string is copied. Then, if the live login is not the update login, the string is
    ''' rewritten to use it. If the live login already is the update login, the saved string is put
    ''' back, which is the path the False call takes after a switch.
    ''' </summary>
    Private Sub _trocarUsuarioDaConexaoParaAtualizarBD(ByVal IcInicioDaAtualizacao As String)
        If IcInicioDaAtualizacao Then
            Dim strConexao As String = String.Empty
            Dim ListItemConexao As String() = BDados.Conexao.ConnectionString.Split(";")
            If ListItemConexao.Length = 4 Then
                For i = 0 To ListItemConexao.Length - 1
                    If i = 3 Then
                        strConexao = strConexao & "PASSWORD=<SENHA_CONEXAO_ATUAL>;CONNECT TIMEOUT=120"
                        ConnectionStringAtual = ConnectionStringAtual & strConexao
                    Else
                        ConnectionStringAtual = ConnectionStringAtual & ListItemConexao(i) & ";"
                    End If
                Next
            Else
                ConnectionStringAtual = BDados.Conexao.ConnectionString
            End If
        End If

        Dim ListItemConexaoAtual As String() = BDados.Conexao.ConnectionString.Split(";")
        ' The login is taken from item 2, after the 8 characters of "USER ID=". For "DATA
        ' SOURCE=s;INITIAL CATALOG=b;USER ID=abc;PASSWORD=p", item 2 is "USER ID=abc" and
        ' LoginAtual is "abc". This assumes the user id is always the third item.
        Dim LoginAtual As String = ListItemConexaoAtual(2).Substring(ListItemConexaoAtual(2).IndexOf("USER ID=") + 8)

        If LoginAtual <> "sAtualizacao5" Then
            ' For a 4-item string, items 2 and 3 are replaced by the update login and a
            ' password-plus-timeout item. The connection string is assigned once the last item has
            ' been built.
            If ListItemConexaoAtual.Length = 4 Then
                For i = 0 To ListItemConexaoAtual.Length - 1
                    If i = 2 Then
                        ConnectionStringAlterada = ConnectionStringAlterada & "USER ID=sAtualizacao5;"
                    ElseIf i = 3 Then
                        ConnectionStringAlterada = ConnectionStringAlterada & "PASSWORD=<SENHA_USUARIO_ATUALIZACAO>;CONNECT TIMEOUT=120"
                        BDados.Conexao.ConnectionString = ConnectionStringAlterada
                    Else
                        ConnectionStringAlterada = ConnectionStringAlterada & ListItemConexaoAtual(i) & ";"
                    End If
                Next
            Else
                ' For longer strings, items 2, 3 and 4 are replaced by the login, the password and
                ' the timeout, and the connection string is assigned once item 4 has been built.
                For i = 0 To ListItemConexaoAtual.Length - 1
                    If i = 2 Then
                        ConnectionStringAlterada = ConnectionStringAlterada & "USER ID=sAtualizacao5;"
                    ElseIf i = 3 Then
                        ConnectionStringAlterada = ConnectionStringAlterada & "PASSWORD=<SENHA_USUARIO_ATUALIZACAO>;"
                    ElseIf i = 4 Then
                        ConnectionStringAlterada = ConnectionStringAlterada & "CONNECT TIMEOUT=120"
                        BDados.Conexao.ConnectionString = ConnectionStringAlterada
                    Else
                        ConnectionStringAlterada = ConnectionStringAlterada & ListItemConexaoAtual(i) & ";"
                    End If
                Next
            End If
        Else
            ' Puts back the string saved at the start of the import, returning the connection to
            ' its original login.
            BDados.Conexao.ConnectionString = ConnectionStringAtual
            IcInicioDaAtualizacao = False
        End If
    End Sub

End Class
