' Business-process layer for customer groups: it checks the user's permission, opens the
' connection held in BDados, and passes the work to a DAL built by FabricaDeDados or to the
' GrupoClienteBO objects themselves. Reads turn DbDataReader rows into GrupoClienteBO instances,
' replacing database nulls with defaults. Salvar and Excluir run inside a new TransactionScope, so
' all their changes commit together or not at all, while Incluir and Alterar run on the plain
' connection. Public methods open and close the connection around each call. The Friend _consultar
' and _obter reuse whatever connection the caller already has open, which fits the Friend
' constructor that takes a shared BancoDeDados.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class GrupoClienteBP

    ''' <summary>
    ''' Connection wrapper shared with every BO this class creates or rebinds through DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User that _acessoPermitido resolves through Contexto before each operation.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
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
    Public Event AndamentoGrupoCliente(ByVal DsAndamento As String)
    ''' <summary>
    ''' Parameterless construction is refused, so every instance is tied to a system module.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GrupoClienteBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument; a module not listed here leaves _BDados unset.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.TMS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.TMS, "")
            Case Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFe, "")
            Case Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTe, "")
            Case Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MDFe, "")
            Case Enumerador.ModuloSistema.Manutencao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Manutencao, "")
            Case Enumerador.ModuloSistema.Conciliacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Conciliacao, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Compras
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Lets other code in the assembly share one BancoDeDados, and so one connection, with this
    ''' class; it pairs with _consultar and _obter, which never open the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Omitted arguments pass 0 and "" to the DAL. The method always returns a list, which is empty
    ''' when no row is read; the connection is opened here and closed in Finally.
    ''' </summary>
    Public Function Consultar(Optional CdGrupoCliente As Integer = Nothing, Optional NmGrupoCliente As String = "") As List(Of GrupoClienteBO)
        Dim GrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Resultado = New List(Of GrupoClienteBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = GrupoClienteDAL._consultar(BDados, CdGrupoCliente, NmGrupoCliente)
            While Dr.Read()
                Dim GrupoClienteItem As New GrupoClienteBO(BDados)
                With GrupoClienteItem
                    ' Database nulls become defaults: 0 for the code and the checksum, "" for the
                    ' name, and the type's default for IcSincronizado.
                    If Not Dr("Cd_GrupoCliente") Is DBNull.Value Then .CdGrupoCliente = Dr("Cd_GrupoCliente") Else .CdGrupoCliente = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not Dr("Nm_GrupoCliente") Is DBNull.Value Then .NmGrupoCliente = Dr("Nm_GrupoCliente") Else .NmGrupoCliente = ""
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                Resultado.Add(GrupoClienteItem)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Code 0, which is also what Nothing means for an Integer, is rejected before any database
    ''' work. The method returns Nothing when no row matches and reads only the first row if several
    ''' come back.
    ''' </summary>
    Public Function Obter(ByRef CdGrupoCliente As Integer) As GrupoClienteBO
        If CdGrupoCliente = Nothing Then Throw New Exception("Erro na consulta da GrupoCliente, não foi informado o código para pesquisa")
        Dim GrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Resultado As GrupoClienteBO = Nothing
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = GrupoClienteDAL._obter(BDados, CdGrupoCliente)
            ' If rather than While, so at most one BO is built.
            If Dr.Read() Then
                Dim GrupoClienteItem As New GrupoClienteBO(BDados)
                With GrupoClienteItem
                    If Not Dr("Cd_GrupoCliente") Is DBNull.Value Then .CdGrupoCliente = Dr("Cd_GrupoCliente") Else .CdGrupoCliente = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not Dr("Nm_GrupoCliente") Is DBNull.Value Then .NmGrupoCliente = Dr("Nm_GrupoCliente") Else .NmGrupoCliente = ""
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                Resultado = GrupoClienteItem
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing the connection, so the caller must
    ''' already have BDados open, for example inside its own transaction; only the reader is closed
    ''' here.
    ''' </summary>
    Friend Function _consultar(Optional CdGrupoCliente As Integer = Nothing, Optional NmGrupoCliente As String = "") As List(Of GrupoClienteBO)
        Dim GrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Resultado = New List(Of GrupoClienteBO)

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = GrupoClienteDAL._consultar(BDados, CdGrupoCliente, NmGrupoCliente)
            While Dr.Read()
                Dim GrupoClienteItem As New GrupoClienteBO(BDados)
                With GrupoClienteItem
                    If Not Dr("Cd_GrupoCliente") Is DBNull.Value Then .CdGrupoCliente = Dr("Cd_GrupoCliente") Else .CdGrupoCliente = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not Dr("Nm_GrupoCliente") Is DBNull.Value Then .NmGrupoCliente = Dr("Nm_GrupoCliente") Else .NmGrupoCliente = ""
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                Resultado.Add(GrupoClienteItem)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Like Obter, but runs on the caller's open connection; it rejects code 0 and returns Nothing
    ''' when nothing matches.
    ''' </summary>
    Friend Function _obter(ByRef CdGrupoCliente As Integer) As GrupoClienteBO
        If CdGrupoCliente = Nothing Then Throw New Exception("Erro na consulta da GrupoCliente, não foi informado o código para pesquisa")
        Dim GrupoClienteDAL = FabricaDeDados.FabricarGrupoClienteDAL
        Dim Dr As Common.DbDataReader = Nothing
        Dim Resultado As GrupoClienteBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = GrupoClienteDAL._obter(BDados, CdGrupoCliente)
            If Dr.Read() Then
                Dim GrupoClienteItem As New GrupoClienteBO(BDados)
                With GrupoClienteItem
                    If Not Dr("Cd_GrupoCliente") Is DBNull.Value Then .CdGrupoCliente = Dr("Cd_GrupoCliente") Else .CdGrupoCliente = Nothing
                    If Not Dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = Dr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If Not Dr("Nm_GrupoCliente") Is DBNull.Value Then .NmGrupoCliente = Dr("Nm_GrupoCliente") Else .NmGrupoCliente = ""
                    If Not Dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = Dr("No_CheckSum") Else .NoCheckSum = 0
                End With
                Resultado = GrupoClienteItem
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Dr Is Nothing Then Dr.Close()
        End Try
        Return Resultado
    End Function
    ''' <summary>
    ''' Saves only items whose FoiAtualizado is set; a list of three with one changed item makes
    ''' exactly one _salvar call, and all calls share one transaction.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoClienteBO As List(Of GrupoClienteBO))
        Try
            BDados.AbrirConexao()
            'para que tenha permissão para salvar é preciso ter permissão de alterar.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the check and reopened inside the scope, so the
            ' connection used for saving is opened while the new transaction is ambient.
            BDados.FecharConexao()
            Using Ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Emissor As GrupoClienteBO In GrupoClienteBO
                    If Emissor.FoiAtualizado Then
                        ' Each item is rebound to this class's BDados so that its _salvar uses the
                        ' connection opened inside the scope.
                        Emissor.DefinirBDados(BDados)
                        Emissor._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned; an exception leaves the scope without
                ' Complete, so disposing it rolls the transaction back.
                Ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item version; unlike the list overload, it does not check FoiAtualizado and always
    ''' calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef GrupoClienteBO As GrupoClienteBO)
        Try
            BDados.AbrirConexao()
            'para que tenha permissão para salvar é preciso ter permissão de alterar.
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                GrupoClienteBO.DefinirBDados(BDados)
                GrupoClienteBO._salvar()
                Ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the Alterar permission. The returned BO keeps BDados, whose connection is closed
    ''' again in Finally before the caller uses the object.
    ''' </summary>
    Public Function Novo() As GrupoClienteBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Dim GrupoCliente As New GrupoClienteBO(BDados)
            Return GrupoCliente
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs _incluir on the plain connection without a TransactionScope and returns its Integer
    ''' result unchanged.
    ''' </summary>
    Public Function Incluir(ByRef GrupoCliente As GrupoClienteBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            GrupoCliente.DefinirBDados(BDados)
            Return GrupoCliente._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Like Incluir, there is no TransactionScope; the BO is rebound to BDados first so that
    ''' _alterar uses the connection opened here.
    ''' </summary>
    Public Sub Alterar(ByRef GrupoCliente As GrupoClienteBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            GrupoCliente.DefinirBDados(BDados)
            GrupoCliente._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list, without any FoiAtualizado filter, in one RequiresNew
    ''' transaction: if any _excluir throws, Complete is skipped and none of the deletions commit.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoClienteBO As List(Of GrupoClienteBO), Optional IcSincronizando As Boolean = Nothing)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' Same close-then-reopen order as Salvar, so the delete connection is opened inside
            ' the new scope.
            Using Ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Emissor As GrupoClienteBO In GrupoClienteBO
                    Emissor.DefinirBDados(BDados)
                    Emissor._excluir()
                Next
                Ts.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item delete, still wrapped in its own RequiresNew transaction.
    ''' </summary>
    Public Sub Excluir(ByRef GrupoClienteBO As GrupoClienteBO, Optional IcSincronizando As Boolean = Nothing)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Ts As New Transactions.TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                GrupoClienteBO.DefinirBDados(BDados)
                GrupoClienteBO._excluir()
                Ts.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the user through Contexto on BDados, so the connection must already be open. Each
    ''' listed method name returns True, and any other name throws ErroGenericoException instead of
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        Dim usuBO = Contexto._obterUsuario(usuarioVO, BDados)
        'segue a modelo de acesso Administrativo    
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            ' Callers must pass "Impremir" spelled exactly like this to match.
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The message includes the requested method name, so an unmatched call can be
                ' traced to the name that was passed.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo & " procure o suporte técnico"}")
        End Select
        Return acessoPermitido
    End Function
End Class
