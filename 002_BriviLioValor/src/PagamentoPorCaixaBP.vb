' Manages PagamentoPorCaixa records as a service over the data layer. It checks a permission name,
' reads rows through an IPagamentoPorCaixaDAL built by FabricaDeDados, and hands
' PagamentoPorCaixaBO objects the shared BancoDeDados so they can save, insert, alter or delete
' themselves. Each public method opens the connection itself and closes it in a Finally block,
' while the Friend _consultar and _obter expect a connection the caller has already opened. Saves
' and deletes through Salvar and Excluir run inside a new TransactionScope, after a permission
' check done on its own open-close of the connection.
Imports System.Transactions
Imports BriviLio.Valor.Comum

Public Class PagamentoPorCaixaBP
    ''' <summary>
    ''' The one BancoDeDados used by every operation of this instance; it is also passed into each
    ''' PagamentoPorCaixaBO built or saved here, so the objects work on the same connection as the
    ''' service.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    Public Sub New()
        ' Building without a module is refused outright, so an instance always starts from one of
        ' the other two constructors.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PagamentoPorCaixaBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados with an empty second argument; a module
        ' value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Comissao : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Comissao, "")
            Case Enumerador.ModuloSistema.Conciliador : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Conciliador, "")
            Case Enumerador.ModuloSistema.Contabil : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Faturamento : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Folha : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Folha, "")
            Case Enumerador.ModuloSistema.NotaFiscalEletrodica : _BDados = New BancoDeDados(Enumerador.ModuloSistema.NotaFiscalEletrodica, "")
            Case Enumerador.ModuloSistema.Patrimonio : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Patrimonio, "")
            Case Enumerador.ModuloSistema.TabelasBasicas : _BDados = New BancoDeDados(Enumerador.ModuloSistema.TabelasBasicas, "")
            Case Enumerador.ModuloSistema.RecursoHumano : _BDados = New BancoDeDados(Enumerador.ModuloSistema.RecursoHumano, "")
            Case Enumerador.ModuloSistema.Frota : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Frota, "")
            Case Enumerador.ModuloSistema.Cobranca : _BDados = New BancoDeDados(Enumerador.ModuloSistema.Cobranca, "")
            Case Enumerador.ModuloSistema.ADM : _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADM, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of creating one, which lets code in the
    ''' same assembly share a connection and call _consultar or _obter while that connection is
    ''' open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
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
    Public Event AndamentoPagamentoPorCaixa(ByVal DsAndamento As String)
    ''' <summary>
    ''' All filters are optional and default to zero or Nothing; the DAL decides how these defaults
    ''' narrow the query, and every row it returns becomes one object in the list.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing) As List(Of PagamentoPorCaixaBO)
        Dim pagamentoPorCaixaDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
        Dim dbr As Common.DbDataReader = Nothing
        Dim listaPagamentoPorCaixaBO As New List(Of PagamentoPorCaixaBO)()

        Try
            BDados.AbrirConexao()
            ' The permission check runs after the connection is opened because _acessoPermitido
            ' loads the user through the same BancoDeDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbr = pagamentoPorCaixaDAL._consultar(BDados, CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)

            Do While dbr.Read()
                Dim pagamentoPorCaixa As New PagamentoPorCaixaBO(BDados)
                With pagamentoPorCaixa
                    ' Each column is tested against DBNull before assignment; a null column sets
                    ' the property to Nothing, which becomes the default of that property's type,
                    ' such as zero for a number.
                    If (dbr("Cd_Pagamento") IsNot System.DBNull.Value) Then .CdPagamento = dbr("Cd_Pagamento") Else .CdPagamento = Nothing
                    If (dbr("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then .CdPessoaUsuaria = dbr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dbr("Dt_Lancamento") IsNot System.DBNull.Value) Then .DtLancamento = dbr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If (dbr("Ic_Sincronizado") IsNot System.DBNull.Value) Then .IcSincronizado = dbr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dbr("No_LancamentoCaixaGeral") IsNot System.DBNull.Value) Then .NoLancamentoCaixaGeral = dbr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = Nothing
                    If (dbr("No_CheckSum") IsNot System.DBNull.Value) Then .NoCheckSum = dbr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaPagamentoPorCaixaBO.Add(pagamentoPorCaixa)
            Loop
        Catch exception As System.Exception
            Throw exception
        Finally
            ' Runs on success and on error alike, so the connection opened above is closed and the
            ' reader is released even when a row fails to map.
            BDados.FecharConexao()
            If dbr IsNot Nothing Then
                dbr.Close()
            End If
        End Try

        ' An empty list, not Nothing, is returned when no row matches.
        Return listaPagamentoPorCaixaBO
    End Function
    Public Function Obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer) As PagamentoPorCaixaBO
        ' The guard throws only when all four keys are at their defaults, for example CdPagamento
        ' = 0, CdPessoaUsuaria = 0, DtLancamento = Nothing and NoLancamentoCaixaGeral = 0; passing
        ' CdPagamento = 5 with the rest at defaults goes on to the query.
        If (CdPagamento = 0 And CdPessoaUsuaria = 0 And DtLancamento = Nothing And NoLancamentoCaixaGeral = Nothing) Then Throw New Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o código para pesquisa")

        Dim pagamentoPorCaixaDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
        Dim dbr As Common.DbDataReader = Nothing
        Dim pagamentoPorCaixa As PagamentoPorCaixaBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbr = pagamentoPorCaixaDAL._obter(BDados, CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)

            ' Only the first row is read; if the DAL returns no row, the method returns Nothing
            ' rather than throwing.
            If dbr.Read() Then
                pagamentoPorCaixa = New PagamentoPorCaixaBO(BDados)
                With pagamentoPorCaixa
                    If (dbr("Cd_Pagamento") IsNot System.DBNull.Value) Then .CdPagamento = dbr("Cd_Pagamento") Else .CdPagamento = Nothing
                    If (dbr("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then .CdPessoaUsuaria = dbr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dbr("Dt_Lancamento") IsNot System.DBNull.Value) Then .DtLancamento = dbr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If (dbr("Ic_Sincronizado") IsNot System.DBNull.Value) Then .IcSincronizado = dbr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dbr("No_LancamentoCaixaGeral") IsNot System.DBNull.Value) Then .NoLancamentoCaixaGeral = dbr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = Nothing
                    If (dbr("No_CheckSum") IsNot System.DBNull.Value) Then .NoCheckSum = dbr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
            If dbr IsNot Nothing Then
                dbr.Close()
            End If
        End Try

        Return pagamentoPorCaixa
    End Function
    ''' <summary>
    ''' Same mapping as Consultar but it neither opens nor closes the connection, so the caller must
    ''' have BDados open before the call and closes it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPagamento As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtLancamento As Date = Nothing, Optional ByVal NoLancamentoCaixaGeral As Integer = Nothing) As List(Of PagamentoPorCaixaBO)
        Dim pagamentoPorCaixaDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
        Dim dbr As Common.DbDataReader = Nothing
        Dim listaPagamentoPorCaixaBO As New List(Of PagamentoPorCaixaBO)()

        Try
            ' The permission lookup still uses BDados, which is why the connection must already be
            ' open here.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbr = pagamentoPorCaixaDAL._consultar(BDados, CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)

            Do While dbr.Read()
                Dim pagamentoPorCaixa As New PagamentoPorCaixaBO(BDados)
                With pagamentoPorCaixa
                    If (dbr("Cd_Pagamento") IsNot System.DBNull.Value) Then .CdPagamento = dbr("Cd_Pagamento") Else .CdPagamento = Nothing
                    If (dbr("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then .CdPessoaUsuaria = dbr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dbr("Dt_Lancamento") IsNot System.DBNull.Value) Then .DtLancamento = dbr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If (dbr("Ic_Sincronizado") IsNot System.DBNull.Value) Then .IcSincronizado = dbr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dbr("No_LancamentoCaixaGeral") IsNot System.DBNull.Value) Then .NoLancamentoCaixaGeral = dbr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = Nothing
                    If (dbr("No_CheckSum") IsNot System.DBNull.Value) Then .NoCheckSum = dbr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
                listaPagamentoPorCaixaBO.Add(pagamentoPorCaixa)
            Loop
        Catch exception As System.Exception
            Throw exception
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If dbr IsNot Nothing Then
                dbr.Close()
            End If
        End Try

        Return listaPagamentoPorCaixaBO
    End Function
    ''' <summary>
    ''' Same key guard and single-row mapping as Obter, without managing the connection; returns
    ''' Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdPagamento As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DtLancamento As Date, ByRef NoLancamentoCaixaGeral As Integer) As PagamentoPorCaixaBO
        If (CdPagamento = 0 And CdPessoaUsuaria = 0 And DtLancamento = Nothing And NoLancamentoCaixaGeral = Nothing) Then Throw New Exception("Erro na consulta da PagamentoPorCaixa, não foi informado o código para pesquisa")

        Dim pagamentoPorCaixaDAL As IPagamentoPorCaixaDAL = FabricaDeDados.FabricarPagamentoPorCaixaDAL()
        Dim dbr As Common.DbDataReader = Nothing
        Dim pagamentoPorCaixa As PagamentoPorCaixaBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            dbr = pagamentoPorCaixaDAL._obter(BDados, CdPagamento, CdPessoaUsuaria, DtLancamento, NoLancamentoCaixaGeral)

            If dbr.Read() Then
                pagamentoPorCaixa = New PagamentoPorCaixaBO(BDados)
                With pagamentoPorCaixa
                    If (dbr("Cd_Pagamento") IsNot System.DBNull.Value) Then .CdPagamento = dbr("Cd_Pagamento") Else .CdPagamento = Nothing
                    If (dbr("Cd_PessoaUsuaria") IsNot System.DBNull.Value) Then .CdPessoaUsuaria = dbr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = Nothing
                    If (dbr("Dt_Lancamento") IsNot System.DBNull.Value) Then .DtLancamento = dbr("Dt_Lancamento") Else .DtLancamento = Nothing
                    If (dbr("Ic_Sincronizado") IsNot System.DBNull.Value) Then .IcSincronizado = dbr("Ic_Sincronizado") Else .IcSincronizado = Nothing
                    If (dbr("No_LancamentoCaixaGeral") IsNot System.DBNull.Value) Then .NoLancamentoCaixaGeral = dbr("No_LancamentoCaixaGeral") Else .NoLancamentoCaixaGeral = Nothing
                    If (dbr("No_CheckSum") IsNot System.DBNull.Value) Then .NoCheckSum = dbr("No_CheckSum") Else .NoCheckSum = Nothing
                End With
            End If
        Catch exception As System.Exception
            Throw exception
        Finally
            If dbr IsNot Nothing Then
                dbr.Close()
            End If
        End Try

        Return pagamentoPorCaixa
    End Function
    ''' <summary>
    ''' Saves a list in one transaction: either every flagged item is written and the scope
    ''' completes, or an exception skips Complete and the scope is disposed without committing.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorCaixaBO As List(Of PagamentoPorCaixaBO))
        Try
            BDados.AbrirConexao()
            ' The connection is opened just for the permission check and closed again, so that the
            ' later open happens while the new TransactionScope is the ambient transaction.
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one, so this save commits or rolls back on its own.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each pagamentoPorCaixaItem As PagamentoPorCaixaBO In PagamentoPorCaixaBO
                    ' Only items whose FoiAtualizado is True are written; with three items and one
                    ' flagged, _salvar runs once.
                    If (pagamentoPorCaixaItem.FoiAtualizado = True) Then
                        ' Each item is pointed at this service's BancoDeDados before saving, so
                        ' all writes share the connection opened inside the scope.
                        pagamentoPorCaixaItem.DefinirBDados(BDados)
                        pagamentoPorCaixaItem._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned without throwing; this marks the scope to
                ' commit when the Using block ends.
                ts.Complete()
            End Using
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of Salvar: same permission check and separate transaction, but the object
    ''' is saved whether or not it is flagged as changed.
    ''' </summary>
    Public Sub Salvar(ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoPorCaixaBO.DefinirBDados(BDados)
                PagamentoPorCaixaBO._salvar()
                ts.Complete()
            End Using
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns a new object already bound to
    ''' BDados; the connection is closed again in Finally before the caller receives the object.
    ''' </summary>
    Public Function Novo() As PagamentoPorCaixaBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Dim pagamentoPorCaixa As New PagamentoPorCaixaBO(BDados)
            Return pagamentoPorCaixa
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts without a TransactionScope, so the insert is only as atomic as _incluir itself; the
    ''' Integer returned is whatever _incluir gives back.
    ''' </summary>
    Public Function Incluir(ByRef PagamentoPorCaixa As PagamentoPorCaixaBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            ' DefinirBDados must come before _incluir so the object writes through the connection
            ' opened above.
            PagamentoPorCaixa.DefinirBDados(BDados)
            Return PagamentoPorCaixa._incluir()
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Alters one object on the connection opened here, with no TransactionScope around the call.
    ''' </summary>
    Public Sub Alterar(ByRef PagamentoPorCaixa As PagamentoPorCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            PagamentoPorCaixa.DefinirBDados(BDados)
            PagamentoPorCaixa._alterar()
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list, with no check on any change flag, inside one new
    ''' transaction; if one deletion throws, Complete is skipped and none of the deletions in this
    ''' scope are committed.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorCaixaBO As List(Of PagamentoPorCaixaBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            ' As in Salvar, the connection is reopened inside the scope after the permission check
            ' so the deletions run while this transaction is ambient.
            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each pagamentoPorCaixaItem As PagamentoPorCaixaBO In PagamentoPorCaixaBO
                    pagamentoPorCaixaItem.DefinirBDados(BDados)
                    pagamentoPorCaixaItem._excluir()
                Next
                ts.Complete()
            End Using
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object form of Excluir with the same permission check, connection reopen and separate
    ''' transaction.
    ''' </summary>
    Public Sub Excluir(ByRef PagamentoPorCaixaBO As PagamentoPorCaixaBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()

            Using ts As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                PagamentoPorCaixaBO.DefinirBDados(BDados)
                PagamentoPorCaixaBO._excluir()
                ts.Complete()
            End Using
        Catch exception As System.Exception
            Throw exception
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Maps an operation name to a permission; each of the five recognised names, Consultar,
    ''' Incluir, Alterar, Excluir and Impremir, yields True, and any other name throws instead of
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Loads the user through Contexto with the current usuarioVO and BDados, which requires
        ' the connection to be open before this method is called.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case (dsMetodo)
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Impremir"
                acessoPermitido = True
            Case Else
                ' The exception text combines the requested name with the support message, so an
                ' unknown name such as "Imprimir" appears in the error the caller sees.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function

End Class
