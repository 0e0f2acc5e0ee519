''' <summary>
''' Loads, saves and deletes card closings, turning reader rows from the IFechamentoCartaoDAL built
''' by FabricaDeDados into FechamentoCartaoBO objects and driving the brand, installment, bank
''' credit and expense records tied to each closing. Public methods open the shared BancoDeDados
''' connection, run _acessoPermitido or delegate, and close the connection in Finally. Friend
''' methods prefixed with an underscore leave the connection alone and expect the caller to have it
''' open, often inside a TransactionScope. SalvarFechamentoCartao runs a fixed chain: save the brand
''' row, generate installments from the brand settings, then create or update bank credits and a fee
''' expense and link them to the installments. Deletions refuse to run when a related bank entry was
''' reconciled and remove installments, then brand rows, then the closing.
''' </summary>
Public Class FechamentoCartaoBP
    ''' <summary>
    ''' Connection holder used by every query and write in this class and handed to each BO and
    ''' helper BP it creates, so all of them run on one connection. A module value not matched in
    ''' the constructor's Select Case leaves it Nothing.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario during the permission check and forwarded to every
    ''' helper BP built by the private factory functions.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoFechamentoCartao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be made by naming a module or by passing an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FechamentoCartaoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados built with that module and an empty second
    ''' argument; the parameters are ByRef but neither is reassigned, so the caller's variables are
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CADASTROS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CADASTROS, "")
            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.ESTOQUE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ESTOQUE, "")
            Case Comum.Enumerador.ModuloSistema.FINANCEIRO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FINANCEIRO, "")
            Case Comum.Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ECF, "")
            Case Comum.Enumerador.ModuloSistema.RESTAURANTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.RESTAURANTE, "")
            Case Comum.Enumerador.ModuloSistema.FOLHA_PAGTO
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FOLHA_PAGTO, "")
            Case Comum.Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFE, "")
            Case Comum.Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTE, "")
            Case Comum.Enumerador.ModuloSistema.GERENCIAL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GERENCIAL, "")
            Case Comum.Enumerador.ModuloSistema.MDFE
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MDFE, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend overload that adopts a BancoDeDados already in use, so calls through the new instance
    ''' run on that same connection; the private factories below build the other BP classes the same
    ''' way with this instance's BDados and user.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the shared connection; the methods below read it through this property rather than
    ''' the field, so both always give the same object.
    ''' </summary>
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
    ''' <summary>
    ''' Every filter is passed unchanged to the DAL. The default #12:00:00 AM# equals Date.MinValue
    ''' in Visual Basic, the same value the Friend _consultar passes for both dates, so the two
    ''' entry points hand the DAL identical values when no dates are given.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFechamentoCartao As Integer = 0,
                              Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal NmAdministradoraCartao As String = "",
                              Optional ByVal DtInicial As Date = #12:00:00 AM#,
                              Optional ByVal DtFinal As Date = #12:00:00 AM#) As List(Of FechamentoCartaoBO)

        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._consultar(BDados, CdFechamentoCartao, CdPessoaUsuaria, NmAdministradoraCartao, DtInicial, DtFinal)
            ' Each row becomes a new FechamentoCartaoBO bound to BDados. A null column becomes 0,
            ' String.Empty, False or Date.MinValue instead of Nothing, so callers test for those
            ' values; a row with a null Dt_FechamentoCartao yields DtFechamentoCartao =
            ' Date.MinValue.
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = drDados.Item("Cd_AdministradoraCartao")
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Nm_AdministradoraCartao") IsNot DBNull.Value Then
                        .NmAdministradoraCartao = drDados.Item("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If drDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drDados.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drDados.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in the order the reader returns them; no sorting or
                ' de-duplication happens here.
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on success, on a failed permission check and on a mapping error, so the
            ' connection opened above is always closed before the method returns or throws.
            BDados.FecharConexao()
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        ' With no matching rows the result is an empty list, never Nothing.
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' The guard throws only when both codes are zero; one non-zero code is enough, so (0, 5)
    ''' reaches the DAL. Only the first row is read, and Nothing is returned when the reader has
    ''' none.
    ''' </summary>
    Public Function Obter(ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As FechamentoCartaoBO
        If (CdFechamentoCartao = 0) And (CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da FechamentoCartao, não foi informado o código para pesquisa")
        End If

        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim FechamentoCartaoBO As FechamentoCartaoBO = Nothing
        Try
            ' Same open-check-query-close sequence as Consultar; the mapping below also covers
            ' Nm_AdministradoraCartao, unlike the Friend _obter.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._obter(BDados, CdFechamentoCartao, CdPessoaUsuaria)
            If drDados.Read Then
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = drDados.Item("Cd_AdministradoraCartao")
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drDados.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drDados.Item("Nm_AdministradoraCartao") IsNot DBNull.Value Then
                        .NmAdministradoraCartao = drDados.Item("Nm_AdministradoraCartao")
                    Else
                        .NmAdministradoraCartao = String.Empty
                    End If
                    If drDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drDados.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The result stays Nothing unless Read returned True, so callers must test it
                ' before use.
                FechamentoCartaoBO = item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return FechamentoCartaoBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Consultar for code that already holds an open connection: it neither
    ''' opens nor closes BDados, filters only by closing and user codes, and leaves
    ''' NmAdministradoraCartao unmapped, so those items keep the FechamentoCartaoBO default for it.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFechamentoCartao As Integer = 0,
                               Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            ' Empty name and Date.MinValue for both dates are passed for the filters this overload
            ' does not expose.
            drDados = FechamentoCartaoDAL._consultar(BDados, CdFechamentoCartao, CdPessoaUsuaria, "", Date.MinValue, Date.MinValue)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = drDados.Item("Cd_AdministradoraCartao")
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drDados.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drDados.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection belongs to the caller.
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Same zero-code guard and single-row read as Obter, but without connection handling and
    ''' without the administrator name, for use inside a sequence that already has BDados open.
    ''' </summary>
    Friend Function _obter(ByRef CdFechamentoCartao As Integer, ByRef CdPessoaUsuaria As Integer) As FechamentoCartaoBO
        If (CdFechamentoCartao = 0) And (CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da FechamentoCartao, não foi informado o código para pesquisa")
        End If

        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader
        Dim FechamentoCartaoBO As FechamentoCartaoBO = Nothing
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._obter(BDados, CdFechamentoCartao, CdPessoaUsuaria)
            If drDados.Read Then
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_AdministradoraCartao") IsNot DBNull.Value Then
                        .CdAdministradoraCartao = drDados.Item("Cd_AdministradoraCartao")
                    Else
                        .CdAdministradoraCartao = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drDados.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If drDados.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drDados.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                FechamentoCartaoBO = item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return FechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction. The connection is opened only for the permission check and
    ''' closed again, then reopened inside the RequiresNew scope so the writes run in a transaction
    ''' of their own, separate from any ambient one. Only items with FoiAtualizado set are written;
    ''' each is rebound to this connection first. If any _salvar throws, Complete is skipped and
    ''' disposing the scope rolls every item back.
    ''' </summary>
    Public Sub Salvar(ByRef FechamentoCartaoBO As List(Of FechamentoCartaoBO))
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As FechamentoCartaoBO In FechamentoCartaoBO
                    If item.FoiAtualizado Then
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object version of the batch Salvar: same check, reopen and RequiresNew scope, but the
    ''' object is saved without testing FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef FechamentoCartaoBO As FechamentoCartaoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FechamentoCartaoBO.DefinirBDados(BDados)
                FechamentoCartaoBO._salvar()
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an unsaved FechamentoCartaoBO bound to BDados; the check uses the "Alterar" key, and
    ''' the connection opened for it is closed by Finally even though Return sits inside Try.
    ''' </summary>
    Public Function Novo() As FechamentoCartaoBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New FechamentoCartaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts without a TransactionScope, so the insert runs on the plain connection; the Integer
    ''' produced by _incluir is passed straight back to the caller.
    ''' </summary>
    Public Function Incluir(ByRef FechamentoCartao As FechamentoCartaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            FechamentoCartao.DefinirBDados(BDados)

            Return FechamentoCartao._incluir()
        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates the closing directly on the open connection, without a TransactionScope, after
    ''' rebinding it to BDados.
    ''' </summary>
    Public Sub Alterar(ByRef FechamentoCartao As FechamentoCartaoBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            FechamentoCartao.DefinirBDados(BDados)

            FechamentoCartao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, whether or not it was changed, inside one RequiresNew scope,
    ''' so a failure on any item rolls back those already deleted in this call.
    ''' </summary>
    Public Sub Excluir(ByRef FechamentoCartaoBO As List(Of FechamentoCartaoBO),
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each item As FechamentoCartaoBO In FechamentoCartaoBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-object delete with the same check, reopen and RequiresNew scope as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef FechamentoCartaoBO As FechamentoCartaoBO,
                       Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                FechamentoCartaoBO.DefinirBDados(BDados)
                FechamentoCartaoBO._excluir()
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new ParcelaFechamentoCartaoBandeiraBP sharing this instance's connection
    ''' and user, so its Friend methods can run on the connection this class has open.
    ''' </summary>
    Public Function _parcelaFechamentoCartaoBandeiraBP() As ParcelaFechamentoCartaoBandeiraBP
        Return New ParcelaFechamentoCartaoBandeiraBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Builds a new FechamentoCartaoBandeiraBP on the shared connection and user each time it is
    ''' called; nothing is cached.
    ''' </summary>
    Private Function _fechamentoCartaoBandeiraBP() As FechamentoCartaoBandeiraBP
        Return New FechamentoCartaoBandeiraBP(BDados, usuarioVO)
    End Function
    ''' <summary>
    ''' New BandeiraCartaoBP on the shared connection, used only for the electronic statement check.
    ''' </summary>
    Private Function _bandeiraCartaoBP() As BandeiraCartaoBP
        Return New BandeiraCartaoBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' New FechamentoDiarioBP on the shared connection, used to read the last management closing
    ''' date before credits and expenses are generated.
    ''' </summary>
    Private Function _fechamentoDiarioBP() As FechamentoDiarioBP
        Return New FechamentoDiarioBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Called with a method key such as "Consultar". The user is loaded through
    ''' Contexto._obterUsuario with BDados, so the connection must already be open. Every listed key
    ''' sets True, so the "= False" tests in callers never throw; the only denial is a key not in
    ''' the list, which throws ErroGenericoException naming that key.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim usuarioBO As UsuarioBO
        Dim icPermit As Boolean = False

        usuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"

                icPermit = True

            Case "Incluir"

                icPermit = True
            Case "Alterar"
                icPermit = True
            Case "Excluir"
                icPermit = True
            Case "Impremir"
                icPermit = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return icPermit
    End Function

    ''' <summary>
    ''' Order matters here: the brand row is saved first, then its CdBandeiraCartao and VlVenda are
    ''' copied onto the closing, because installment generation reads both from the closing.
    ''' Installments, bank credits and the fee expense follow on one connection opened inside a
    ''' RequiresNew scope, so any exception, such as the electronic statement check, undoes the
    ''' brand save as well. No permission check runs here.
    ''' </summary>
    Public Sub SalvarFechamentoCartao(ByVal FechamentoCartaoBO As FechamentoCartaoBO, ByVal FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO)
        Try
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                With FechamentoCartaoBandeiraBO
                    ._salvar()
                    FechamentoCartaoBO.CdBandeiraCartao = FechamentoCartaoBandeiraBO.CdBandeiraCartao
                    FechamentoCartaoBO.VlVenda = FechamentoCartaoBandeiraBO.VlVenda
                End With
                _incluirParcelaFechamentoCartaoBandeira(FechamentoCartaoBO)
                ' Credits and expenses are both generated from the installments saved just before
                ' them, so these two calls must stay after
                ' _incluirParcelaFechamentoCartaoBandeira.
                _incluirCreditoBancarioDeFechamentoCartao(FechamentoCartaoBO.CdPessoaUsuaria, FechamentoCartaoBO.CdFechamentoCartao)
                _incluirDespesaDeFechamentoCartao(FechamentoCartaoBO.CdPessoaUsuaria, FechamentoCartaoBO.CdFechamentoCartao)
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The reconciliation check and the brand query run before the scope. The public
    ''' ExisteLancamentoBancarioQueFoiConciliado closes the connection in its Finally, so calling it
    ''' inside the scope would close the connection the transaction is using.
    ''' </summary>
    Public Sub ExcluirFechamentoCartao(ByVal FechamentoCartaoBO As FechamentoCartaoBO)
        Dim fechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim lstFechamentoCartaoBandeiraBO As New List(Of FechamentoCartaoBandeiraBO)
        If ExisteLancamentoBancarioQueFoiConciliado(FechamentoCartaoBO.CdPessoaUsuaria, FechamentoCartaoBO.CdFechamentoCartao) = True Then
            Throw New Exception("Lançamento(s) bancário relacionado a esse fechamento já foi conciliado, exclusão não permitida")
        End If
        lstFechamentoCartaoBandeiraBO = _fechamentoCartaoBandeiraBP().ConsultarFechamentoCartaoBandeira(FechamentoCartaoBO.CdPessoaUsuaria, FechamentoCartaoBO.CdFechamentoCartao)

        Try
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' One installment BO is reused for every brand; only the user and closing codes
                ' are set on it before _excluirParcelaFechamentoCartaoBandeira, and its brand code
                ' is never assigned.
                Dim parcelaFechamentoCartaoBandeiraBO As New ParcelaFechamentoCartaoBandeiraBO(BDados)
                ' For each brand its installments are removed first and the brand row second, and
                ' the closing itself is removed only after the loop, so child rows go before their
                ' parents.
                For Each fechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO In lstFechamentoCartaoBandeiraBO
                    With parcelaFechamentoCartaoBandeiraBO
                        .CdPessoaUsuaria = fechamentoCartaoBandeiraBO.CdPessoaUsuaria
                        .CdFechamentoCartao = fechamentoCartaoBandeiraBO.CdFechamentoCartao
                        ._excluirParcelaFechamentoCartaoBandeira()
                    End With
                    With fechamentoCartaoBandeiraBO
                        .CdPessoaUsuaria = fechamentoCartaoBandeiraBO.CdPessoaUsuaria
                        .CdFechamentoCartao = fechamentoCartaoBandeiraBO.CdFechamentoCartao
                        .CdBandeiraCartao = fechamentoCartaoBandeiraBO.CdBandeiraCartao
                        ._excluir()
                    End With
                Next
                ' The closing row is deleted through the DAL with the open connection, inside the
                ' same scope, so a failure here also restores the installments and brand rows
                ' deleted above.
                fechamentoCartaoDAL._excluirFechamentoCartao(BDados, FechamentoCartaoBO.CdPessoaUsuaria, FechamentoCartaoBO.CdFechamentoCartao)
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The reconciliation guard works at closing level, so one reconciled entry anywhere in the
    ''' closing blocks deleting any of its brands. The installment list is read before the scope for
    ''' the same reason as in ExcluirFechamentoCartao.
    ''' </summary>
    Public Sub ExcluirFechamentoCartaoBandeira(ByVal FechamentoCartaoBandeiraBO As FechamentoCartaoBandeiraBO)
        Dim lstParcelaFechamentoCartaoBandeiraBO As New List(Of ParcelaFechamentoCartaoBandeiraBO)
        If ExisteLancamentoBancarioQueFoiConciliado(FechamentoCartaoBandeiraBO.CdPessoaUsuaria, FechamentoCartaoBandeiraBO.CdFechamentoCartao) = True Then
            Throw New Exception("Lançamento(s) bancário relacionado a esse fechamento já foi conciliado, exclusão não permitida")
        End If
        lstParcelaFechamentoCartaoBandeiraBO = _parcelaFechamentoCartaoBandeiraBP.ConsultarParcelaFechamentoCartaoBandeiraParaExclusao(FechamentoCartaoBandeiraBO.CdPessoaUsuaria, FechamentoCartaoBandeiraBO.CdFechamentoCartao, FechamentoCartaoBandeiraBO.CdBandeiraCartao)

        Try
            Using trans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each installment of the brand is deleted before the brand row, all inside the
                ' RequiresNew scope, so a failure leaves the brand and its installments as they
                ' were.
                For Each parcelaFechamentoCartaoBandeiraBO As ParcelaFechamentoCartaoBandeiraBO In lstParcelaFechamentoCartaoBandeiraBO
                    With parcelaFechamentoCartaoBandeiraBO
                        ._excluir()
                    End With
                Next
                With FechamentoCartaoBandeiraBO
                    ._excluir()
                End With
                trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Public wrapper that opens the connection for the helper's Friend query, which expects an
    ''' open connection, and closes it again in Finally.
    ''' </summary>
    Public Function ConsultarFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of FechamentoCartaoBandeiraBO)
        Try
            BDados.AbrirConexao()
            Return _fechamentoCartaoBandeiraBP._consultarFechamentoCartaoBandeira(CdPessoaUsuaria, CdFechamentoCartao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Same wrapper pattern as ConsultarFechamentoCartaoBandeira, for the installments of every
    ''' brand in the closing.
    ''' </summary>
    Public Function ConsultarParcelaFechamentoCartaoBandeira(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of ParcelaFechamentoCartaoBandeiraBO)
        Try
            BDados.AbrirConexao()
            Return _parcelaFechamentoCartaoBandeiraBP._consultarParcelaFechamentoCartaoBandeira(CdPessoaUsuaria, CdFechamentoCartao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Opens and closes the connection itself, so it suits standalone calls; inside a transaction
    ''' the Friend _existeLancamentoBancarioQueFoiConciliado keeps the connection open.
    ''' </summary>
    Public Function ExisteLancamentoBancarioQueFoiConciliado(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Boolean
        Try
            BDados.AbrirConexao()
            Return _existeLancamentoBancarioQueFoiConciliado(CdPessoaUsuaria, CdFechamentoCartao)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Compares the card totals recorded in the cash registers with the closing total for one user
    ''' and day. It returns True when they match and throws otherwise, so it never returns False.
    ''' With no result row both sides stay 0 and it returns True; a zero user code or Date.MinValue
    ''' makes the query helper throw first.
    ''' </summary>
    Public Function VerificarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamentoCartao As Date) As Boolean
        Dim FechamentoCartaoBO As FechamentoCartaoBO
        Dim retorno As Boolean
        retorno = True
        FechamentoCartaoBO = _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(CdPessoaUsuaria, DtFechamentoCartao)
        Dim _vlCaixa As Decimal = 0
        Dim _vlCartao As Decimal = 0

        If FechamentoCartaoBO IsNot Nothing Then
            If Not FechamentoCartaoBO.VlSomaRecebimentoCartaoNosCaixa Then _vlCaixa = FechamentoCartaoBO.VlSomaRecebimentoCartaoNosCaixa
            ' A zero closing total is skipped, which leaves _vlCartao at its starting 0, so the
            ' outcome equals assigning it.
            If Not (FechamentoCartaoBO.VlSomaFechamentoCartao = 0) Then _vlCartao = FechamentoCartaoBO.VlSomaFechamentoCartao
        End If

        If _vlCaixa = _vlCartao Then
            retorno = True
        Else
            ' The message shows both sums with the "###,###,##0.00" pattern, whose group and
            ' decimal separators follow the current culture; 1250.5 becomes 1,250.50 under an
            ' English culture.
            Throw New Exception("Soma das vendas de cartões nos caixas: " & Format(FechamentoCartaoBO.VlSomaRecebimentoCartaoNosCaixa, "###,###,##0.00") & ", no fechamento dos cartões: " & Format(FechamentoCartaoBO.VlSomaFechamentoCartao, "###,###,##0.00"))
        End If
        Return retorno
    End Function
    ''' <summary>
    ''' Returns one BO per credit date that still lacks a bank entry for the user; only
    ''' DtCreditoBanco is filled and every other property keeps its FechamentoCartaoBO default.
    ''' _incluirCreditoBancarioDeFechamentoCartao walks these dates, and the caller must have the
    ''' connection open.
    ''' </summary>
    Friend Function _consultarDataCreditoBancoSemLancamentoNoBanco(ByVal CdPessoaUsuaria As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._consultarDataCreditoBancoSemLancamentoNoBanco(BDados, CdPessoaUsuaria)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Dt_CreditoBanco") IsNot DBNull.Value Then
                        .DtCreditoBanco = drDados.Item("Dt_CreditoBanco")
                    Else
                        .DtCreditoBanco = Date.MinValue
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Returns the installments due on one credit date that have no bank entry yet, with the bank,
    ''' branch, account, entry type, expected date, amount, fee and history needed to build a
    ''' LanCcBancariaBO. A null Cd_Conta becomes 0, which the credit routine rejects with a message
    ''' naming DsHistorico.
    ''' </summary>
    Friend Function _fechamentoCartaoSemLancamentoNoBanco(ByVal CdPessoaUsuaria As Integer, ByVal DtCreditoBanco As Date) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._fechamentoCartaoSemLancamentoNoBanco(BDados, CdPessoaUsuaria, DtCreditoBanco)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = drDados.Item("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If drDados.Item("No_Parcela") IsNot DBNull.Value Then
                        .NoParcela = drDados.Item("No_Parcela")
                    Else
                        .NoParcela = 0
                    End If
                    If drDados.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = drDados.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If drDados.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = drDados.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If drDados.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = drDados.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If drDados.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = drDados.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If drDados.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = drDados.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Date.MinValue
                    End If
                    If drDados.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = drDados.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If drDados.Item("Vl_Administracao") IsNot DBNull.Value Then
                        .VlAdministracao = drDados.Item("Vl_Administracao")
                    Else
                        .VlAdministracao = 0
                    End If
                    If drDados.Item("Tx_Administracao") IsNot DBNull.Value Then
                        .TxAdministracao = drDados.Item("Tx_Administracao")
                    Else
                        .TxAdministracao = 0
                    End If
                    If drDados.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = drDados.Item("Nm_BandeiraCartao")
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If drDados.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = drDados.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Same columns as the query for installments without an entry, plus No_LanCcBancaria, so
    ''' existing bank entries of one closing can be loaded by number and rewritten with current
    ''' values.
    ''' </summary>
    Friend Function _fechamentoCartaoComLancamentoNoBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._fechamentoCartaoComLancamentoNoBanco(BDados, CdPessoaUsuaria, CdFechamentoCartao)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = drDados.Item("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If drDados.Item("No_Parcela") IsNot DBNull.Value Then
                        .NoParcela = drDados.Item("No_Parcela")
                    Else
                        .NoParcela = 0
                    End If
                    If drDados.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = drDados.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If drDados.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = drDados.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If drDados.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = drDados.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If drDados.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = drDados.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If drDados.Item("Dt_LanPrevisto") IsNot DBNull.Value Then
                        .DtLanPrevisto = drDados.Item("Dt_LanPrevisto")
                    Else
                        .DtLanPrevisto = Date.MinValue
                    End If
                    If drDados.Item("Vl_Lancamento") IsNot DBNull.Value Then
                        .VlLancamento = drDados.Item("Vl_Lancamento")
                    Else
                        .VlLancamento = 0
                    End If
                    If drDados.Item("Vl_Administracao") IsNot DBNull.Value Then
                        .VlAdministracao = drDados.Item("Vl_Administracao")
                    Else
                        .VlAdministracao = 0
                    End If
                    If drDados.Item("Tx_Administracao") IsNot DBNull.Value Then
                        .TxAdministracao = drDados.Item("Tx_Administracao")
                    Else
                        .TxAdministracao = 0
                    End If
                    If drDados.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = drDados.Item("Nm_BandeiraCartao")
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If drDados.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = drDados.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If drDados.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = drDados.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function


    ''' <summary>
    ''' Returns the closing dates of the user that still have installments with no expense; only
    ''' DtFechamentoCartao is filled, and each date leads to one expense header.
    ''' </summary>
    Friend Function _dataFechamentoCartaoSemLancamentoDespesa(ByVal CdPessoaUsuaria As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._dataFechamentoCartaoSemLancamentoDespesa(BDados, CdPessoaUsuaria)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function
    ''' <summary>
    ''' Installments of one closing date lacking an expense item. Here a null Cd_SeqDespesa or
    ''' No_ItemDespesa becomes Nothing instead of 0, which Visual Basic turns into 0 for a plain
    ''' Integer property and into an empty value for a Nullable one.
    ''' </summary>
    Friend Function _fechamentoCartaoSemLancamentoDespesa(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamentoCartao As Date) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._fechamentoCartaoSemLancamentoDespesa(BDados, CdPessoaUsuaria, DtFechamentoCartao)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = drDados.Item("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If drDados.Item("No_Parcela") IsNot DBNull.Value Then
                        .NoParcela = drDados.Item("No_Parcela")
                    Else
                        .NoParcela = 0
                    End If
                    If drDados.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = drDados.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Vl_Administracao") IsNot DBNull.Value Then
                        .VlAdministracao = drDados.Item("Vl_Administracao")
                    Else
                        .VlAdministracao = 0
                    End If
                    If drDados.Item("Tx_Administracao") IsNot DBNull.Value Then
                        .TxAdministracao = drDados.Item("Tx_Administracao")
                    Else
                        .TxAdministracao = 0
                    End If
                    If drDados.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = drDados.Item("Nm_BandeiraCartao")
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If drDados.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = drDados.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If drDados.Item("Cd_SeqDespesa") IsNot DBNull.Value Then
                        .CdSeqDespesa = drDados.Item("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If drDados.Item("No_ItemDespesa") IsNot DBNull.Value Then
                        .NoItemDespesa = drDados.Item("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Same mapping as the query for installments without an expense, filtered by closing code so
    ''' the expense items already linked to that closing can be updated.
    ''' </summary>
    Friend Function _fechamentoCartaoComLancamentoDespesa(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            If _acessoPermitido("Consultar") = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            drDados = FechamentoCartaoDAL._fechamentoCartaoComLancamentoDespesa(BDados, CdPessoaUsuaria, CdFechamentoCartao)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drDados.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If drDados.Item("Cd_FechamentoCartao") IsNot DBNull.Value Then
                        .CdFechamentoCartao = drDados.Item("Cd_FechamentoCartao")
                    Else
                        .CdFechamentoCartao = 0
                    End If
                    If drDados.Item("Cd_BandeiraCartao") IsNot DBNull.Value Then
                        .CdBandeiraCartao = drDados.Item("Cd_BandeiraCartao")
                    Else
                        .CdBandeiraCartao = 0
                    End If
                    If drDados.Item("No_Parcela") IsNot DBNull.Value Then
                        .NoParcela = drDados.Item("No_Parcela")
                    Else
                        .NoParcela = 0
                    End If
                    If drDados.Item("Cd_TipoLanCCBancaria") IsNot DBNull.Value Then
                        .CdTipoLanCCBancaria = drDados.Item("Cd_TipoLanCCBancaria")
                    Else
                        .CdTipoLanCCBancaria = 0
                    End If
                    If drDados.Item("Dt_FechamentoCartao") IsNot DBNull.Value Then
                        .DtFechamentoCartao = drDados.Item("Dt_FechamentoCartao")
                    Else
                        .DtFechamentoCartao = Date.MinValue
                    End If
                    If drDados.Item("Vl_Administracao") IsNot DBNull.Value Then
                        .VlAdministracao = drDados.Item("Vl_Administracao")
                    Else
                        .VlAdministracao = 0
                    End If
                    If drDados.Item("Tx_Administracao") IsNot DBNull.Value Then
                        .TxAdministracao = drDados.Item("Tx_Administracao")
                    Else
                        .TxAdministracao = 0
                    End If
                    If drDados.Item("Nm_BandeiraCartao") IsNot DBNull.Value Then
                        .NmBandeiraCartao = drDados.Item("Nm_BandeiraCartao")
                    Else
                        .NmBandeiraCartao = String.Empty
                    End If
                    If drDados.Item("Ds_Historico") IsNot DBNull.Value Then
                        .DsHistorico = drDados.Item("Ds_Historico")
                    Else
                        .DsHistorico = String.Empty
                    End If
                    If drDados.Item("Cd_SeqDespesa") IsNot DBNull.Value Then
                        .CdSeqDespesa = drDados.Item("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = Nothing
                    End If
                    If drDados.Item("No_ItemDespesa") IsNot DBNull.Value Then
                        .NoItemDespesa = drDados.Item("No_ItemDespesa")
                    Else
                        .NoItemDespesa = Nothing
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Splits the sale into QtParcelas installments of the brand. Every installment but the last
    ''' gets VlVenda / n rounded to two decimals and subtracted from a running remainder, and the
    ''' last takes that remainder, so the parts always add up to VlVenda: 100.00 over 3 gives 33.33,
    ''' 33.33 and 33.34. With QtParcelas 0 the loop never runs and no installment is written.
    ''' </summary>
    Friend Sub _incluirParcelaFechamentoCartaoBandeira(ByVal FechamentoCartaoBO As FechamentoCartaoBO)
        Dim ParcelaFechamentoCartaoBandeiraBO As New ParcelaFechamentoCartaoBandeiraBO(BDados)
        Dim vlDistribuicao As Decimal
        Dim noParcela As Long
        Dim bandeiraCartaoBO As New BandeiraCartaoBO(BDados)
        With bandeiraCartaoBO
            .CdBandeiraCartao = FechamentoCartaoBO.CdBandeiraCartao
            ' The brand is loaded first because its QtParcelas and QtPrazoRecebimento drive both
            ' the number of installments and their credit dates.
            ._consultar()
        End With
        vlDistribuicao = FechamentoCartaoBO.VlVenda
        noParcela = bandeiraCartaoBO.QtParcelas 'QtParcelas
        For i As Long = 1 To noParcela
            ' One BO is reused for every installment; the key fields are set and _consultar is
            ' called before the date and value, so the computed fields written afterwards replace
            ' whatever it loaded.
            With ParcelaFechamentoCartaoBandeiraBO
                .CdPessoaUsuaria = FechamentoCartaoBO.CdPessoaUsuaria
                .CdFechamentoCartao = FechamentoCartaoBO.CdFechamentoCartao
                .CdBandeiraCartao = FechamentoCartaoBO.CdBandeiraCartao
                .NoParcela = i
                ._consultar()
                ' Installment i is credited i times the brand's receiving period after the closing
                ' date: with a 30-day period, installment 1 falls 30 days after closing and
                ' installment 2 falls 60 days after.
                .DtCreditoBanco = FechamentoCartaoBO.DtFechamentoCartao.AddDays(i * bandeiraCartaoBO.QtPrazoRecebimento)
                If noParcela = 1 Then
                    .VlVenda = FechamentoCartaoBO.VlVenda
                Else
                    If i = noParcela Then
                        .VlVenda = vlDistribuicao
                    Else
                        .VlVenda = Math.Round(FechamentoCartaoBO.VlVenda / noParcela, 2)
                        vlDistribuicao -= .VlVenda
                    End If
                End If
                ' The check uses the user code of the loaded brand and the installment's credit
                ' date; when it matches, the exception stops the loop, and installments already
                ' saved in this call are undone only if the caller's transaction is rolled back.
                If _existeExtratoEletronicoParaBandeira(bandeiraCartaoBO.CdPessoaUsuaria, bandeiraCartaoBO.CdBandeiraCartao, ParcelaFechamentoCartaoBandeiraBO.DtCreditoBanco) Then
                    Throw New Exception("Lançamento não permitido, essa bandeira está configurada para receber extrato eletrônico")
                Else
                    ._salvar()
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Covers every credit date of the user still lacking a bank entry, not only the given closing.
    ''' Each date must fall after the last management closing, or the method throws and asks for
    ''' that closing to be removed. Only when nothing is pending and a closing code above zero is
    ''' given are that closing's existing entries rewritten instead.
    ''' </summary>
    Friend Sub _incluirCreditoBancarioDeFechamentoCartao(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer)
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Dim lstFechamentoCartaoSemLancamentoNoBancoBO As New List(Of FechamentoCartaoBO)
        Dim dtUltimoFechamentoGerencial As Date
        dtUltimoFechamentoGerencial = _fechamentoDiarioBP()._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria)
        lstFechamentoCartaoBO = _consultarDataCreditoBancoSemLancamentoNoBanco(CdPessoaUsuaria)
        If lstFechamentoCartaoBO.Count > 0 Then
            For Each fechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoBO
                If fechamentoCartaoBO.DtCreditoBanco <= dtUltimoFechamentoGerencial Then
                    Throw New Exception("Existe credito de lançamento de cartão para ser processado de : " & Format(fechamentoCartaoBO.DtCreditoBanco, "dd/MM/yyyy") & ", o último fechamento gerencial foi:" & Format(dtUltimoFechamentoGerencial, "dd/MM/yyyy") & ", é necessário excluir o fechamento gerencial.")
                End If
                lstFechamentoCartaoSemLancamentoNoBancoBO = _fechamentoCartaoSemLancamentoNoBanco(CdPessoaUsuaria, fechamentoCartaoBO.DtCreditoBanco)
                ' A single LanCcBancariaBO is created per credit date and reused for each
                ' installment; Limpar resets it before the fields are set, so no value carries
                ' over between entries.
                Dim lancamentoCreditoCcBancariaBO As New LanCcBancariaBO(BDados)
                For Each itemFechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoSemLancamentoNoBancoBO
                    ' Both Nothing and 0 count as a missing account; the reader mapping already
                    ' turns a null column into 0.
                    If itemFechamentoCartaoBO.CdConta Is Nothing OrElse itemFechamentoCartaoBO.CdConta = 0 Then
                        Throw New Exception("Não foi configurado a conta de crédito para " & itemFechamentoCartaoBO.DsHistorico)
                    End If
                    With lancamentoCreditoCcBancariaBO
                        .Limpar()
                        .CdPessoaUsuaria = itemFechamentoCartaoBO.CdPessoaUsuaria
                        .CdBanco = itemFechamentoCartaoBO.CdBanco
                        .CdAgencia = itemFechamentoCartaoBO.CdAgencia
                        .CdConta = itemFechamentoCartaoBO.CdConta
                        .CdTipoLanCCBancaria = itemFechamentoCartaoBO.CdTipoLanCCBancaria
                        .DtLanPrevisto = itemFechamentoCartaoBO.DtLanPrevisto
                        ' The bank receives the installment net of the administration fee: an
                        ' installment of 500.00 with a 15.00 fee is posted as 485.00.
                        .VlLancamento = itemFechamentoCartaoBO.VlLancamento - itemFechamentoCartaoBO.VlAdministracao
                        .DsHistorico = itemFechamentoCartaoBO.DsHistorico
                        .IcLancamentoFeitoPeloSistema = True
                        ._incluir()
                    End With
                    ' NoLanCcBancaria is read after _incluir and passed on, so the installment is
                    ' linked to the bank entry just created; this is what stops the next run from
                    ' treating it as pending.
                    _associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(itemFechamentoCartaoBO.CdPessoaUsuaria, itemFechamentoCartaoBO.CdFechamentoCartao, itemFechamentoCartaoBO.CdBandeiraCartao, itemFechamentoCartaoBO.NoParcela, lancamentoCreditoCcBancariaBO.NoLanCcBancaria)
                Next
            Next
        Else
            ' Update path: reached only when no credit date is pending at all.
            Dim lstFechamentoCartaoLancadoBO As New List(Of FechamentoCartaoBO)
            Dim lancamentoCreditoCcBancariaBO As New LanCcBancariaBO(BDados)
            If CdFechamentoCartao > 0 Then
                lstFechamentoCartaoLancadoBO = _fechamentoCartaoComLancamentoNoBanco(CdPessoaUsuaria, CdFechamentoCartao)
                For Each itemFechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoLancadoBO
                    With lancamentoCreditoCcBancariaBO
                        .Limpar()
                        .CdPessoaUsuaria = itemFechamentoCartaoBO.CdPessoaUsuaria
                        ' The stored entry number is set before _salvar so the existing bank entry
                        ' is rewritten with the net value rather than a new one being added.
                        .NoLanCcBancaria = itemFechamentoCartaoBO.NoLanCcBancaria
                        .CdBanco = itemFechamentoCartaoBO.CdBanco
                        .CdAgencia = itemFechamentoCartaoBO.CdAgencia
                        .CdConta = itemFechamentoCartaoBO.CdConta
                        .CdTipoLanCCBancaria = itemFechamentoCartaoBO.CdTipoLanCCBancaria
                        .DtLanPrevisto = itemFechamentoCartaoBO.DtLanPrevisto
                        .VlLancamento = itemFechamentoCartaoBO.VlLancamento - itemFechamentoCartaoBO.VlAdministracao
                        .DsHistorico = itemFechamentoCartaoBO.DsHistorico
                        .IcLancamentoFeitoPeloSistema = True
                        ._salvar()
                    End With
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each closing date still lacking an expense, one DespesaBO header is inserted with
    ''' VlTotal 0, and one ItemDespesaBO is added for every installment with a positive fee and
    ''' linked to it. The header is then reloaded, recalculated and altered. Unlike the credit
    ''' routine, the update block at the end runs whether or not new expenses were created, whenever
    ''' the closing code is above zero.
    ''' </summary>
    Friend Sub _incluirDespesaDeFechamentoCartao(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer)
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Dim lstFechamentoCartaoSemLancamentoDespesaBO As New List(Of FechamentoCartaoBO)
        Dim NoItemDespesaEstatico As Integer
        Dim dtUltimoFechamentoGerencial As Date
        dtUltimoFechamentoGerencial = _fechamentoDiarioBP()._obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria)
        Dim lcc As New LanCcBancariaBO(BDados)
        Dim fcbo As New FechamentoCartaoBO(BDados)
        Dim dbo As New DespesaBO(BDados)
        Dim idbo As New ItemDespesaBO(BDados)
        lstFechamentoCartaoBO = _dataFechamentoCartaoSemLancamentoDespesa(CdPessoaUsuaria)
        If lstFechamentoCartaoBO.Count > 0 Then
            For Each fechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoBO
                ' Dates on or before the last management closing make the method throw, the same
                ' cut-off applied to bank credits.
                If fechamentoCartaoBO.DtFechamentoCartao <= dtUltimoFechamentoGerencial Then
                    Throw New Exception("Existe credito de lançamento de cartão para ser processado de : " & Format(fechamentoCartaoBO.DtFechamentoCartao, "dd/MM/yyyy") & ", o último fechamento gerencial foi:" & Format(dtUltimoFechamentoGerencial, "dd/MM/yyyy") & ", é necessário excluir o fechamento gerencial.")
                End If
                lstFechamentoCartaoSemLancamentoDespesaBO = _fechamentoCartaoSemLancamentoDespesa(CdPessoaUsuaria, fechamentoCartaoBO.DtFechamentoCartao)
                ' A fresh header is created per closing date, while the item object is reused and
                ' fully reassigned for each installment.
                Dim dbo1 As New DespesaBO(BDados)
                Dim idbo1 As New ItemDespesaBO(BDados)
                With dbo1
                    .CdPessoaUsuaria = CdPessoaUsuaria
                    .DtLancamento = fechamentoCartaoBO.DtFechamentoCartao
                    .CdFornecedor = 0
                    .NoNota = 0
                    .VlTotal = 0
                    .NoTipoDespesa = 1
                    ' Only the date part of the current time is kept as the inclusion date.
                    .DtInclusao = Date.Parse(Now).Date
                    .DsDespesa = "TAXA ADMINISTRACAO CARTAO"
                    .IcLancamentoFeitoPeloSistema = True
                    ._incluir()
                End With
                ' Item numbers start at NoItemDespesa of the date entry when it is above zero,
                ' otherwise at 1, and go up by one per item written: fees 12.50, 0 and 8.00
                ' starting at 1 give items 1 and 2, and the zero-fee installment gets no item and
                ' no link.
                If fechamentoCartaoBO.NoItemDespesa > 0 Then
                    NoItemDespesaEstatico = fechamentoCartaoBO.NoItemDespesa
                Else
                    NoItemDespesaEstatico = 1
                End If
                For Each itemFechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoSemLancamentoDespesaBO
                    If itemFechamentoCartaoBO.VlAdministracao > 0 Then
                        With idbo1
                            .CdPessoaUsuaria = dbo1.CdPessoaUsuaria
                            .NoItemDespesa = NoItemDespesaEstatico
                            .CdSeqDespesa = dbo1.CdSeqDespesa
                            ' The account comes from the company data held in Contexto, so each
                            ' fee item is booked to the account configured there for card sales.
                            .CdContaGerencial = Contexto.EmpresaUsuariaBO.CdContaGerencialTaxaVendaComCartao
                            .NmHistoricoComplementar = "TAXA CARTAO " & itemFechamentoCartaoBO.NmBandeiraCartao
                            .VlLancamento = itemFechamentoCartaoBO.VlAdministracao
                            .CdCentroDeResultado = 1
                            ._incluir()
                        End With
                        ' The new item's sequence and number are stored against the installment,
                        ' which keeps it out of later queries for installments lacking an expense.
                        _associarParcelaFechamentoCartaoBandeiraAoItemDespesa(itemFechamentoCartaoBO.CdPessoaUsuaria, itemFechamentoCartaoBO.CdFechamentoCartao, itemFechamentoCartaoBO.CdBandeiraCartao, itemFechamentoCartaoBO.NoParcela, idbo1.CdSeqDespesa, idbo1.NoItemDespesa)
                        NoItemDespesaEstatico = NoItemDespesaEstatico + 1
                    End If
                Next
                ' The header is reloaded and recalculated only after all its items exist, so the
                ' totals written by _alterar include every item added in this pass.
                dbo1._consultar()
                dbo1._calcularValores()
                dbo1._alterar()
            Next
        End If
        Dim lstFechamentoCartaoLancadoBO As New List(Of FechamentoCartaoBO)
        Dim dboUp As New DespesaBO(BDados)
        Dim idboUp As New ItemDespesaBO(BDados)
        ' For an existing closing, every linked expense item is updated to the installment's
        ' current fee and its header is reloaded and recalculated, so the totals follow the new
        ' item value.
        If CdFechamentoCartao > 0 Then
            lstFechamentoCartaoLancadoBO = _fechamentoCartaoComLancamentoDespesa(CdPessoaUsuaria, CdFechamentoCartao)
            For Each itemFechamentoCartaoBO As FechamentoCartaoBO In lstFechamentoCartaoLancadoBO

                'Alterar ItemDespesa
                With idboUp
                    .CdPessoaUsuaria = itemFechamentoCartaoBO.CdPessoaUsuaria
                    .NoItemDespesa = itemFechamentoCartaoBO.NoItemDespesa
                    .CdSeqDespesa = itemFechamentoCartaoBO.CdSeqDespesa
                    ._consultar()
                    .VlLancamento = itemFechamentoCartaoBO.VlAdministracao
                    ._alterar()
                End With
                'Alterar Despesa
                With dboUp
                    ' Limpar clears values left by the previous iteration before the next header
                    ' is loaded by user and sequence.
                    .Limpar()
                    .CdPessoaUsuaria = itemFechamentoCartaoBO.CdPessoaUsuaria
                    .CdSeqDespesa = itemFechamentoCartaoBO.CdSeqDespesa
                    ._consultar(itemFechamentoCartaoBO.CdPessoaUsuaria, itemFechamentoCartaoBO.CdSeqDespesa)
                    ._calcularValores()
                    ._alterar()
                End With
            Next
        End If

    End Sub

    ''' <summary>
    ''' For each row the query returns, the same DAL association is issued with the method's own
    ''' arguments; the loop variable is not used, so no rows means no association and several rows
    ''' repeat the identical call.
    ''' </summary>
    Friend Sub _associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer, ByVal NoLanCcBancaria As Integer)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)

        lstFechamentoCartaoBO = _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela)
        For Each item As FechamentoCartaoBO In lstFechamentoCartaoBO
            FechamentoCartaoDAL._associarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(BDados, CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela, NoLanCcBancaria)
        Next
    End Sub

    ''' <summary>
    ''' Reads the bank entry numbers tied to one installment, keeping only No_LanCcBancaria with
    ''' null as 0; no permission check and no connection handling, so the caller keeps the
    ''' connection open.
    ''' </summary>
    Private Function _consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            drDados = FechamentoCartaoDAL._consultarParcelaFechamentoCartaoBandeiraAoLancamentoBanco(BDados, CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = drDados.Item("No_LanCcBancaria")
                    Else
                        .NoLanCcBancaria = 0
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function

    ''' <summary>
    ''' Same pattern as the bank association: one DAL association call per row returned by the
    ''' item-expense query, each with the arguments passed in.
    ''' </summary>
    Friend Sub _associarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer, ByVal CdSeqDespesa As Integer, ByVal NoItemDespesa As Integer)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)

        lstFechamentoCartaoBO = _consultarParcelaFechamentoCartaoBandeiraAoItemDespesa(CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela)
        For Each item As FechamentoCartaoBO In lstFechamentoCartaoBO
            FechamentoCartaoDAL._associarParcelaFechamentoCartaoBandeiraAoItemDespesa(BDados, CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela, CdSeqDespesa, NoItemDespesa)
        Next
    End Sub


    ''' <summary>
    ''' Reads the expense sequences tied to one installment; only Cd_SeqDespesa is mapped, with null
    ''' as 0.
    ''' </summary>
    Friend Function _consultarParcelaFechamentoCartaoBandeiraAoItemDespesa(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer, ByVal CdBandeiraCartao As Integer, ByVal NoParcela As Integer) As List(Of FechamentoCartaoBO)
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim lstFechamentoCartaoBO As New List(Of FechamentoCartaoBO)
        Try
            drDados = FechamentoCartaoDAL._consultarParcelaFechamentoCartaoBandeiraAoItemDespesa(BDados, CdPessoaUsuaria, CdFechamentoCartao, CdBandeiraCartao, NoParcela)
            Do While drDados.Read
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Cd_SeqDespesa") IsNot DBNull.Value Then
                        .CdSeqDespesa = drDados.Item("Cd_SeqDespesa")
                    Else
                        .CdSeqDespesa = 0
                    End If
                End With
                lstFechamentoCartaoBO.Add(item)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return lstFechamentoCartaoBO
    End Function
    ''' <summary>
    ''' Asks the DAL directly on the current connection, with no open, close or permission check, so
    ''' it can run inside a transaction that already holds the connection open.
    ''' </summary>
    Friend Function _existeLancamentoBancarioQueFoiConciliado(ByVal CdPessoaUsuaria As Integer, ByVal CdFechamentoCartao As Integer) As Boolean
        Dim lancamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Return lancamentoCartaoDAL._existeLancamentoBancarioQueFoiConciliado(BDados, CdPessoaUsuaria, CdFechamentoCartao)
    End Function

    ''' <summary>
    ''' The function has no As clause, so its return type is Object; the If that calls it relies on
    ''' the value returned by BandeiraCartaoBP being usable as a Boolean.
    ''' </summary>
    Friend Function _existeExtratoEletronicoParaBandeira(ByVal CdPessoaUsuaria As Integer, ByVal CdBandeiraCartao As Integer, ByVal DtCreditoBanco As Date)
        Dim bandeiraCartaoBP As BandeiraCartaoBP
        bandeiraCartaoBP = _bandeiraCartaoBP()
        Return bandeiraCartaoBP._existeExtratoEletronicoParaBandeira(CdPessoaUsuaria, CdBandeiraCartao, DtCreditoBanco)
    End Function


    ''' <summary>
    ''' Rejects a zero user code or Date.MinValue before querying. Unlike the other Friend methods
    ''' it opens and closes the connection itself and runs no permission check, so it must not be
    ''' called while another step depends on the connection staying open. It returns Nothing when
    ''' there is no row, and null sums become 0.
    ''' </summary>
    Friend Function _consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(ByVal CdPessoaUsuaria As Integer, ByVal DtFechamentoCartao As Date) As FechamentoCartaoBO
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da FechamentoCartao, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If DtFechamentoCartao = Date.MinValue Then
            Throw New Exception("Erro na consulta da FechamentoCartao, não foi informado o código DtFechamentoCartao para pesquisa")
        End If
        Dim FechamentoCartaoDAL As IFechamentoCartaoDAL = FabricaDeDados.FabricarFechamentoCartaoDAL
        Dim drDados As Common.DbDataReader = Nothing
        Dim FechamentoCartaoBO As FechamentoCartaoBO = Nothing
        Try
            BDados.AbrirConexao()
            drDados = FechamentoCartaoDAL._consultarSomaVendaCartaoNoCaixaXFechamentoMaisExtratoEletronico(BDados, CdPessoaUsuaria, DtFechamentoCartao)
            If drDados.Read Then
                Dim item As New FechamentoCartaoBO(BDados)
                With item
                    If drDados.Item("Vl_SomaFechamentoCartao") IsNot DBNull.Value Then
                        .VlSomaFechamentoCartao = drDados.Item("Vl_SomaFechamentoCartao")
                    Else
                        .VlSomaFechamentoCartao = 0
                    End If
                    If drDados.Item("Vl_SomaRecebimentoCartaoNosCaixa") IsNot DBNull.Value Then
                        .VlSomaRecebimentoCartaoNosCaixa = drDados.Item("Vl_SomaRecebimentoCartaoNosCaixa")
                    Else
                        .VlSomaRecebimentoCartaoNosCaixa = 0
                    End If
                End With
                FechamentoCartaoBO = item
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drDados IsNot Nothing Then drDados.Close()
        End Try
        Return FechamentoCartaoBO
    End Function
End Class
