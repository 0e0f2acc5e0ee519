' Business layer for cheque-in-deposit records, identified by a deposit code, a user person code
' and a receipt number. Each public method opens the shared BancoDeDados connection, runs
' _acessoPermitido, then hands the work to a DAL from FabricaDeDados or to the BO's own _salvar,
' _incluir, _alterar or _excluir. Each public method closes the connection in Finally. The Friend
' _consultar and _obter do the same reads but neither open nor close the connection, so a caller
' already holding it open can reuse it. List saves and every delete run inside a new
' TransactionScope, and all four read methods map the same five columns, turning DBNull into 0.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

Public Class ChequeEmDepositoCCBancariaBP
#Region "construtores"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ChequeEmDepositoCCBancariaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument. A module value not listed here leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case ModuloSistema.DFe : Me._BDados = New BancoDeDados(ModuloSistema.DFe, "")
            Case ModuloSistema.Boleto : Me._BDados = New BancoDeDados(ModuloSistema.Boleto, "")
            Case ModuloSistema.Controlador : Me._BDados = New BancoDeDados(ModuloSistema.Controlador, "")
            Case ModuloSistema.GrupoSinco : Me._BDados = New BancoDeDados(ModuloSistema.GrupoSinco, "")
            Case ModuloSistema.MecaWeb : Me._BDados = New BancoDeDados(ModuloSistema.MecaWeb, "")
            Case ModuloSistema.ControladorWeb : Me._BDados = New BancoDeDados(ModuloSistema.ControladorWeb, "")
            Case ModuloSistema.MDFe : Me._BDados = New BancoDeDados(ModuloSistema.MDFe, "")
            Case ModuloSistema.NFe : Me._BDados = New BancoDeDados(ModuloSistema.NFe, "")
            Case ModuloSistema.CTe : Me._BDados = New BancoDeDados(ModuloSistema.CTe, "")
            Case ModuloSistema.NFCe : Me._BDados = New BancoDeDados(ModuloSistema.NFCe, "")
            Case ModuloSistema.ECF : Me._BDados = New BancoDeDados(ModuloSistema.ECF, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Shares a BancoDeDados the caller already owns, possibly already open, instead of building
    ''' one from a module.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region
    ''' <summary>
    ''' The single connection object used by every method here and handed to every BO this class
    ''' creates, saves or deletes.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    ''' <summary>
    ''' The user passed to Contexto._obterUsuario on every access check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Event AndamentoChequeEmDepositoCCBancaria(ByVal DsAndamento As String)
#Region "consultar"
    ''' <summary>
    ''' Each argument defaults to 0, and how a zero acts as a filter is decided by DAL._consultar.
    ''' Returns an empty list, not Nothing, when no row matches, and each row becomes a BO bound to
    ''' BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdDepositoCCBancaria As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of ChequeEmDepositoCCBancariaBO)
        Dim DAL As IChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListaChequeEmDepositoCCBancaria As New List(Of ChequeEmDepositoCCBancariaBO)
        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAL._consultar(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
            While dr.Read
                Dim ChequeEmDepositoCCBancaria As New ChequeEmDepositoCCBancariaBO(BDados)
                With ChequeEmDepositoCCBancaria
                    ' DBNull becomes 0 so the BO never receives DBNull. For example, a row with a
                    ' null No_CheckSum yields NoCheckSum = 0, and the same mapping repeats for all
                    ' five columns.
                    If Not dr("Cd_DepositoCCBancaria") Is DBNull.Value Then
                        .CdDepositoCCBancaria = dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaChequeEmDepositoCCBancaria.Add(ChequeEmDepositoCCBancaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike. dr is still Nothing if the failure came before
            ' the DAL call, hence the check on the next line.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListaChequeEmDepositoCCBancaria
    End Function
#End Region
#Region "obter"
    ''' <summary>
    ''' At least one key must be nonzero: (0, 0, 5) passes, while (0, 0, 0) throws before any
    ''' connection is opened. Only the first row is read, and Nothing is returned when there is
    ''' none.
    ''' </summary>
    Public Function Obter(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As ChequeEmDepositoCCBancariaBO
        If CdDepositoCCBancaria = 0 And CdPessoaUsuaria = 0 And NoRecebimento = 0 Then Throw New Exception("Erro na consulta da ChequeEmDepositoCCBancaria, não foi informado o código para pesquisa")
        Dim DAL As IChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL
        ' A VB local reference starts as Nothing, so the Finally check is still valid if the
        ' failure happens before assignment.
        Dim dr As Common.DbDataReader
        Dim ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAL._obter(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
            ' Any further rows the DAL returns are ignored.
            If dr.Read Then
                ChequeEmDepositoCCBancaria = New ChequeEmDepositoCCBancariaBO(BDados)
                With ChequeEmDepositoCCBancaria
                    If Not dr("Cd_DepositoCCBancaria") Is DBNull.Value Then
                        .CdDepositoCCBancaria = dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ChequeEmDepositoCCBancaria
    End Function
#End Region
#Region "_consultar"
    ''' <summary>
    ''' Same mapping as Consultar, but the caller must already have BDados open. It stays open
    ''' afterwards, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdDepositoCCBancaria As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NoRecebimento As Integer = 0) As List(Of ChequeEmDepositoCCBancariaBO)
        Dim DAL As IChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL
        Dim dr As Common.DbDataReader = Nothing
        Dim ListaChequeEmDepositoCCBancaria As New List(Of ChequeEmDepositoCCBancariaBO)
        Try
            ' The access check runs on the caller's open connection, since it loads the user
            ' through BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAL._consultar(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
            While dr.Read
                Dim ChequeEmDepositoCCBancaria As New ChequeEmDepositoCCBancariaBO(BDados)
                With ChequeEmDepositoCCBancaria
                    If Not dr("Cd_DepositoCCBancaria") Is DBNull.Value Then
                        .CdDepositoCCBancaria = dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaChequeEmDepositoCCBancaria.Add(ChequeEmDepositoCCBancaria)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Unlike Consultar, the connection is not closed, so the caller keeps ownership of it.
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ListaChequeEmDepositoCCBancaria
    End Function
#End Region
#Region "_obter"
    ''' <summary>
    ''' Same as Obter, including the all-zero guard and the Nothing result when no row is found, but
    ''' it works on a connection the caller has already opened and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdDepositoCCBancaria As Integer, ByRef CdPessoaUsuaria As Integer, ByRef NoRecebimento As Integer) As ChequeEmDepositoCCBancariaBO
        If CdDepositoCCBancaria = 0 And CdPessoaUsuaria = 0 And NoRecebimento = 0 Then Throw New Exception("Erro na consulta da ChequeEmDepositoCCBancaria, não foi informado o código para pesquisa")
        Dim DAL As IChequeEmDepositoCCBancariaDAL = FabricaDeDados.FabricarChequeEmDepositoCCBancariaDAL
        Dim dr As Common.DbDataReader
        Dim ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO = Nothing
        Try
            ' Relies on the caller's open connection for the user lookup.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dr = DAL._obter(BDados, CdDepositoCCBancaria, CdPessoaUsuaria, NoRecebimento)
            If dr.Read Then
                ChequeEmDepositoCCBancaria = New ChequeEmDepositoCCBancariaBO(BDados)
                With ChequeEmDepositoCCBancaria
                    If Not dr("Cd_DepositoCCBancaria") Is DBNull.Value Then
                        .CdDepositoCCBancaria = dr("Cd_DepositoCCBancaria")
                    Else
                        .CdDepositoCCBancaria = 0
                    End If
                    If Not dr("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = dr("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Not dr("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = dr("Ic_Sincronizado")
                    Else
                        .IcSincronizado = 0
                    End If
                    If Not dr("No_Recebimento") Is DBNull.Value Then
                        .NoRecebimento = dr("No_Recebimento")
                    Else
                        .NoRecebimento = 0
                    End If
                    If Not dr("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = dr("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try
        Return ChequeEmDepositoCCBancaria
    End Function
#End Region
#Region "salvar"
    ''' <summary>
    ''' Only items whose FoiAtualizado is True are saved. All of them are saved in one transaction,
    ''' so if any _salvar throws, Complete is skipped and disposing the scope rolls back every save.
    ''' An empty list, or one with no updated items, writes nothing.
    ''' </summary>
    Public Sub Salvar(ByRef ChequeEmDepositoCCBancariaBO As List(Of ChequeEmDepositoCCBancariaBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            ' The connection used for the permission check is closed so it can be opened again
            ' inside the scope. An ADO.NET connection opened inside a TransactionScope can enlist
            ' in that ambient transaction.
            BDados.FecharConexao()
            ' RequiresNew makes this transaction independent of any transaction the caller has
            ' open, so it commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO In ChequeEmDepositoCCBancariaBO
                    ' Each item is rebound to this class's connection before saving, because the
                    ' item may have been built on a different BancoDeDados.
                    If ChequeEmDepositoCCBancaria.FoiAtualizado Then ChequeEmDepositoCCBancaria.DefinirBDados(BDados) : ChequeEmDepositoCCBancaria._salvar()
                Next
                ' Marks the scope to commit when the Using block disposes it. Without this call,
                ' disposal rolls everything back.
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs whether the transaction committed or not, after the scope has been disposed.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this saves the item whether or not FoiAtualizado is set.
    ''' </summary>
    Public Sub Salvar(ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' Same close-then-reopen pattern as the list overload, so the single save runs in its
            ' own new transaction.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ChequeEmDepositoCCBancariaBO.DefinirBDados(BDados)
                ChequeEmDepositoCCBancariaBO._salvar()
                ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "novo/incluir"
    ''' <summary>
    ''' Requires the Incluir permission. Returns a blank BO bound to BDados that is not yet stored,
    ''' and the connection is closed before it is returned.
    ''' </summary>
    Public Function Novo() As ChequeEmDepositoCCBancariaBO
        Dim ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ChequeEmDepositoCCBancaria = New ChequeEmDepositoCCBancariaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return ChequeEmDepositoCCBancaria
    End Function
    ''' <summary>
    ''' Returns whatever the BO's _incluir returns. There is no TransactionScope, so atomicity rests
    ''' on _incluir. The Finally block still closes the connection after the Return inside Try.
    ''' </summary>
    Public Function Incluir(ByRef ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ChequeEmDepositoCCBancaria.DefinirBDados(BDados)
            Return ChequeEmDepositoCCBancaria._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "alterar"
    ''' <summary>
    ''' Runs without a TransactionScope, using one connection for both the check and the change.
    ''' </summary>
    Public Sub Alterar(ByRef ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ChequeEmDepositoCCBancaria.DefinirBDados(BDados)
            ChequeEmDepositoCCBancaria._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "excluir"
    ''' <summary>
    ''' Every item in the list is deleted, regardless of FoiAtualizado, in one new transaction, so a
    ''' failure on any item rolls back the whole batch.
    ''' </summary>
    Public Sub Excluir(ByRef ChequeEmDepositoCCBancariaBO As List(Of ChequeEmDepositoCCBancariaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' The connection is reopened inside the scope so the deletes run in the new
            ' transaction.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each ChequeEmDepositoCCBancaria As ChequeEmDepositoCCBancariaBO In ChequeEmDepositoCCBancariaBO
                    ChequeEmDepositoCCBancaria.DefinirBDados(BDados)
                    ChequeEmDepositoCCBancaria._excluir()
                Next
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes one item in its own new transaction, closing and reopening the connection around the
    ''' scope as the list overload does.
    ''' </summary>
    Public Sub Excluir(ByRef ChequeEmDepositoCCBancariaBO As ChequeEmDepositoCCBancariaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ChequeEmDepositoCCBancariaBO.DefinirBDados(BDados)
                ChequeEmDepositoCCBancariaBO._excluir()
                ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "acesso"
    ''' <summary>
    ''' Returns True for the five method names below and throws ErroGenericoException for any other,
    ''' so it never returns False. The caller must already have BDados open, because the user is
    ''' loaded through it first.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acesso As Boolean = False
        Dim u As UsuarioBO
        ' Called before the method name is checked, so any failure while loading the user surfaces
        ' before the name match.
        u = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acesso = True
            Case "Incluir"
                acesso = True
            Case "Alterar"
                acesso = True
            Case "Excluir"
                acesso = True
            ' The name passed in must match one of these labels exactly, so a caller must use this
            ' spelling.
            Case "Impremir"
                acesso = True
            Case Else
                ' An unknown method name produces an error message that includes the name it was
                ' given.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acesso
    End Function
#End Region

End Class
