' Business-layer access point for LacreBomba records. Each public operation opens the shared
' BancoDeDados connection and checks permission through _acessoPermitido. It then calls the
' ILacreBombaDAL built by FabricaDeDados (for reads) or the LacreBombaBO's own _salvar, _incluir,
' _alterar or _excluir (for writes), and closes the connection in Finally. Reads turn each
' DbDataReader row into a LacreBombaBO bound to the same BDados, mapping DBNull to Nothing or
' String.Empty. Salvar and Excluir close the connection after the permission check and reopen it
' inside a new TransactionScope, which commits only when Complete is reached. The Friend
' _consultar and _obter never open or close the connection, so their caller must already hold it
' open.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum

Public Class LacreBombaBP
    ''' <summary>
    ''' Connection wrapper shared by every operation and handed to every LacreBombaBO this class
    ''' builds or receives; stays Nothing when the constructor gets a module it does not list.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module (and user) or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LacreBombaBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Every case builds the BancoDeDados for that same module with an empty string argument; a
        ' ModuloSistema value not listed here leaves _BDados as Nothing, and the first
        ' BDados.AbrirConexao call would then fail.
        Select Case NoModuloSistema
            Case ModuloSistema.FinanceiroDesktop : _BDados = New BancoDeDados(ModuloSistema.FinanceiroDesktop, "")
            Case ModuloSistema.RecepcaoDesktopPSW : _BDados = New BancoDeDados(ModuloSistema.RecepcaoDesktopPSW, "")
            Case ModuloSistema.PedidoDesktop : _BDados = New BancoDeDados(ModuloSistema.PedidoDesktop, "")
            Case ModuloSistema.AutoAtendimentoWeb : _BDados = New BancoDeDados(ModuloSistema.AutoAtendimentoWeb, "")
            Case ModuloSistema.ServicosApiRest : _BDados = New BancoDeDados(ModuloSistema.ServicosApiRest, "")
            Case ModuloSistema.SistemaFinanceiroWeb : _BDados = New BancoDeDados(ModuloSistema.SistemaFinanceiroWeb, "")
            Case ModuloSistema.AdministradorServidorBancoFirebird : _BDados = New BancoDeDados(ModuloSistema.AdministradorServidorBancoFirebird, "")
            Case ModuloSistema.AdministradorServidorBancoPostgress : _BDados = New BancoDeDados(ModuloSistema.AdministradorServidorBancoPostgress, "")
            Case ModuloSistema.AnalistaChamados : _BDados = New BancoDeDados(ModuloSistema.AnalistaChamados, "")
            Case ModuloSistema.ExportadorAutomaticoDados : _BDados = New BancoDeDados(ModuloSistema.ExportadorAutomaticoDados, "")
            Case ModuloSistema.VendasOrcamentosApp : _BDados = New BancoDeDados(ModuloSistema.VendasOrcamentosApp, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller instead of creating one, so other classes of the
    ''' same assembly can run this class's _consultar and _obter on a connection they have already
    ''' opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Declared for progress messages; no method in this class raises it.
    ''' </summary>
    Public Event AndamentoLacreBomba(ByVal DsAndamento As String)

    ''' <summary>
    ''' Integer filters default to Nothing, which is 0 for Integer, and the description to ""; they
    ''' go to the DAL unchanged, so how 0 or "" narrow the query is decided there. The connection is
    ''' opened before the permission check because _acessoPermitido looks up the user through
    ''' BDados.
    ''' </summary>
    Public Function Consultar(Optional CdBomba As Integer = Nothing, Optional CdLacreBomba As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DsLacreBomba As String = "") As List(Of LacreBombaBO)
        Dim LacreBombaDAL As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim drLacreBomba As DbDataReader = Nothing
        Dim ListaLacreBomba As New List(Of LacreBombaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLacreBomba = LacreBombaDAL._consultar(BDados, CdBomba, CdLacreBomba, CdPessoaUsuaria, DsLacreBomba)
            ' One new LacreBombaBO per row; a query with no rows returns an empty list, never
            ' Nothing.
            While drLacreBomba.Read
                Dim LacreBomba = New LacreBombaBO(BDados)
                With LacreBomba
                    ' A DBNull column becomes Nothing, so an Integer field with a null value reads
                    ' back as 0 and cannot be told apart from a stored 0; only Ds_LacreBomba falls
                    ' back to String.Empty.
                    If Not drLacreBomba.Item("Cd_Bomba") Is DBNull.Value Then : .CdBomba = drLacreBomba.Item("Cd_Bomba") : Else : .CdBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_LacreBomba") Is DBNull.Value Then : .CdLacreBomba = drLacreBomba.Item("Cd_LacreBomba") : Else : .CdLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drLacreBomba.Item("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing : End If
                    If Not drLacreBomba.Item("Ds_LacreBomba") Is DBNull.Value Then : .DsLacreBomba = drLacreBomba.Item("Ds_LacreBomba") : Else : .DsLacreBomba = String.Empty : End If
                    If Not drLacreBomba.Item("Dt_AplicacaoLacreBomba") Is DBNull.Value Then : .DtAplicacaoLacreBomba = drLacreBomba.Item("Dt_AplicacaoLacreBomba") : Else : .DtAplicacaoLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drLacreBomba.Item("Ic_Sincronizado") : Else : .IcSincronizado = Nothing : End If
                    If Not drLacreBomba.Item("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drLacreBomba.Item("No_CheckSum") : Else : .NoCheckSum = Nothing : End If
                End With
                ListaLacreBomba.Add(LacreBomba)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened at the start is released
            ' even when the permission check or the read throws.
            BDados.FecharConexao()
            If drLacreBomba IsNot Nothing Then drLacreBomba.Close()
        End Try

        Return ListaLacreBomba
    End Function
    ''' <summary>
    ''' Looks up a single record by any combination of the three codes and returns Nothing when the
    ''' DAL reader has no row.
    ''' </summary>
    Public Function Obter(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As LacreBombaBO
        ' Uses And, so all three comparisons run; the call is refused only when every code is 0,
        ' e.g. (0, 0, 0) throws while (0, 5, 0) goes on to the DAL.
        If CdBomba = Nothing And _
            CdLacreBomba = Nothing And _
            CdPessoaUsuaria = Nothing Then
            Throw New System.Exception("Erro na consulta da LacreBomba, não foi informado o código para pesquisa")
        End If

        Dim LacreBombaDAL As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim drLacreBomba As DbDataReader = Nothing
        Dim LacreBomba As LacreBombaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLacreBomba = LacreBombaDAL._obter(BDados, CdBomba, CdLacreBomba, CdPessoaUsuaria)
            ' Only the first row is read; any further rows the DAL returns are ignored.
            If drLacreBomba.Read Then
                LacreBomba = New LacreBombaBO(BDados)
                With LacreBomba
                    If Not drLacreBomba.Item("Cd_Bomba") Is DBNull.Value Then : .CdBomba = drLacreBomba.Item("Cd_Bomba") : Else : .CdBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_LacreBomba") Is DBNull.Value Then : .CdLacreBomba = drLacreBomba.Item("Cd_LacreBomba") : Else : .CdLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drLacreBomba.Item("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing : End If
                    If Not drLacreBomba.Item("Ds_LacreBomba") Is DBNull.Value Then : .DsLacreBomba = drLacreBomba.Item("Ds_LacreBomba") : Else : .DsLacreBomba = String.Empty : End If
                    If Not drLacreBomba.Item("Dt_AplicacaoLacreBomba") Is DBNull.Value Then : .DtAplicacaoLacreBomba = drLacreBomba.Item("Dt_AplicacaoLacreBomba") : Else : .DtAplicacaoLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drLacreBomba.Item("Ic_Sincronizado") : Else : .IcSincronizado = Nothing : End If
                    If Not drLacreBomba.Item("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drLacreBomba.Item("No_CheckSum") : Else : .NoCheckSum = Nothing : End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drLacreBomba IsNot Nothing Then drLacreBomba.Close()
        End Try

        Return LacreBomba
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but without AbrirConexao or FecharConexao; both the
    ''' permission check and the DAL query use BDados as the caller left it, and only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdBomba As Integer = Nothing, Optional CdLacreBomba As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DsLacreBomba As String = "") As List(Of LacreBombaBO)
        Dim LacreBombaDAL As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim drLacreBomba As DbDataReader = Nothing
        Dim ListaLacreBomba As New List(Of LacreBombaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            drLacreBomba = LacreBombaDAL._consultar(BDados, CdBomba, CdLacreBomba, CdPessoaUsuaria, DsLacreBomba)
            While drLacreBomba.Read
                Dim LacreBomba = New LacreBombaBO(BDados)
                With LacreBomba
                    If Not drLacreBomba.Item("Cd_Bomba") Is DBNull.Value Then : .CdBomba = drLacreBomba.Item("Cd_Bomba") : Else : .CdBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_LacreBomba") Is DBNull.Value Then : .CdLacreBomba = drLacreBomba.Item("Cd_LacreBomba") : Else : .CdLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drLacreBomba.Item("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing : End If
                    If Not drLacreBomba.Item("Ds_LacreBomba") Is DBNull.Value Then : .DsLacreBomba = drLacreBomba.Item("Ds_LacreBomba") : Else : .DsLacreBomba = String.Empty : End If
                    If Not drLacreBomba.Item("Dt_AplicacaoLacreBomba") Is DBNull.Value Then : .DtAplicacaoLacreBomba = drLacreBomba.Item("Dt_AplicacaoLacreBomba") : Else : .DtAplicacaoLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drLacreBomba.Item("Ic_Sincronizado") : Else : .IcSincronizado = Nothing : End If
                    If Not drLacreBomba.Item("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drLacreBomba.Item("No_CheckSum") : Else : .NoCheckSum = Nothing : End If
                End With
                ListaLacreBomba.Add(LacreBomba)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If drLacreBomba IsNot Nothing Then drLacreBomba.Close()
        End Try

        Return ListaLacreBomba
    End Function
    ''' <summary>
    ''' Same guard and mapping as Obter, leaving the connection state to the caller, as _consultar
    ''' does.
    ''' </summary>
    Friend Function _obter(ByRef CdBomba As Integer, ByRef CdLacreBomba As Integer, ByRef CdPessoaUsuaria As Integer) As LacreBombaBO
        If CdBomba = Nothing And _
            CdLacreBomba = Nothing And _
            CdPessoaUsuaria = Nothing Then
            Throw New System.Exception("Erro na consulta da LacreBomba, não foi informado o código para pesquisa")
        End If

        Dim LacreBombaDAL As ILacreBombaDAL = FabricaDeDados.FabricarLacreBombaDAL
        Dim drLacreBomba As DbDataReader = Nothing
        Dim LacreBomba As LacreBombaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Runs on whatever connection, and any transaction, the caller currently has open on
            ' BDados.
            drLacreBomba = LacreBombaDAL._obter(BDados, CdBomba, CdLacreBomba, CdPessoaUsuaria)
            If drLacreBomba.Read Then
                LacreBomba = New LacreBombaBO(BDados)
                With LacreBomba
                    If Not drLacreBomba.Item("Cd_Bomba") Is DBNull.Value Then : .CdBomba = drLacreBomba.Item("Cd_Bomba") : Else : .CdBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_LacreBomba") Is DBNull.Value Then : .CdLacreBomba = drLacreBomba.Item("Cd_LacreBomba") : Else : .CdLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Cd_PessoaUsuaria") Is DBNull.Value Then : .CdPessoaUsuaria = drLacreBomba.Item("Cd_PessoaUsuaria") : Else : .CdPessoaUsuaria = Nothing : End If
                    If Not drLacreBomba.Item("Ds_LacreBomba") Is DBNull.Value Then : .DsLacreBomba = drLacreBomba.Item("Ds_LacreBomba") : Else : .DsLacreBomba = String.Empty : End If
                    If Not drLacreBomba.Item("Dt_AplicacaoLacreBomba") Is DBNull.Value Then : .DtAplicacaoLacreBomba = drLacreBomba.Item("Dt_AplicacaoLacreBomba") : Else : .DtAplicacaoLacreBomba = Nothing : End If
                    If Not drLacreBomba.Item("Ic_Sincronizado") Is DBNull.Value Then : .IcSincronizado = drLacreBomba.Item("Ic_Sincronizado") : Else : .IcSincronizado = Nothing : End If
                    If Not drLacreBomba.Item("No_CheckSum") Is DBNull.Value Then : .NoCheckSum = drLacreBomba.Item("No_CheckSum") : Else : .NoCheckSum = Nothing : End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drLacreBomba IsNot Nothing Then drLacreBomba.Close()
        End Try

        Return LacreBomba
    End Function
    ''' <summary>
    ''' The permission check runs on its own short connection, which is closed before the
    ''' TransactionScope so the connection is reopened inside the new scope. RequiresNew starts a
    ''' transaction independent of any ambient one the caller holds.
    ''' </summary>
    Public Sub Salvar(ByRef LacreBombaBO As List(Of LacreBombaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Only records whose FoiAtualizado is True are written; each one is bound to this
                ' BDados first, because _salvar works on the BO's own connection.
                For Each registro In LacreBombaBO
                    If registro.FoiAtualizado Then
                        registro.DefinirBDados(BDados)
                        registro._salvar()
                    End If
                Next
                ' Must stay after the loop: if any _salvar throws, Complete is skipped and
                ' disposing the scope rolls back every record of the batch that took part in the
                ' transaction.
                trans.Complete()
            End Using
        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record form of the batch Salvar: same check-close-reopen order and RequiresNew scope,
    ''' but _salvar runs without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef LacreBombaBO As LacreBombaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LacreBombaBO.DefinirBDados(BDados)
                LacreBombaBO._salvar()
                trans.Complete()
            End Using
        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the "Alterar" permission and returns an unsaved LacreBombaBO already bound to
    ''' BDados; the Finally still closes the connection after the Return value is computed.
    ''' </summary>
    Public Function Novo() As LacreBombaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New LacreBombaBO(BDados)
        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Unlike Salvar and Excluir, opens no TransactionScope; the Integer returned is whatever the
    ''' BO's _incluir returns, passed through unchanged.
    ''' </summary>
    Public Function Incluir(ByRef LacreBomba As LacreBombaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            LacreBomba.DefinirBDados(BDados)
            Return LacreBomba._incluir()
        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs _alterar directly on the open connection, with no TransactionScope around it.
    ''' </summary>
    Public Sub Alterar(ByRef LacreBomba As LacreBombaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            LacreBomba.DefinirBDados(BDados)
            LacreBomba._alterar()
        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter. The check-close-reopen order
    ''' and RequiresNew scope match the batch Salvar, so a failure on any record leaves Complete
    ''' unreached and the deletions made inside the scope are not committed.
    ''' </summary>
    Public Sub Excluir(ByRef LacreBombaBO As List(Of LacreBombaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each registro In LacreBombaBO
                    registro.DefinirBDados(BDados)
                    registro._excluir()
                Next
                trans.Complete()
            End Using

        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record form of the batch Excluir, run in its own RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef LacreBombaBO As LacreBombaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                LacreBombaBO.DefinirBDados(BDados)
                LacreBombaBO._excluir()
                trans.Complete()
            End Using

        Catch gEx As Exception
            Throw gEx
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Fetches the user through Contexto._obterUsuario with the current usuarioVO and BDados before
    ''' deciding, so any failure of that lookup propagates to the caller. The answer depends only on
    ''' dsMetodo: each of the five listed names returns True, and any other name throws. The
    ''' callers' own "sem permissão" exceptions are therefore reached only if this Select changes.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : acessoPermitido = True
            Case "Incluir" : acessoPermitido = True
            Case "Alterar" : acessoPermitido = True
            Case "Excluir" : acessoPermitido = True
            Case "Impremir" : acessoPermitido = True
            ' A misspelled or new method name passed by a caller lands here and stops the
            ' operation with ErroGenericoException rather than returning False.
            Case Else : Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo + " procure o suporte técnico"}")
        End Select

        Return acessoPermitido
    End Function
End Class
