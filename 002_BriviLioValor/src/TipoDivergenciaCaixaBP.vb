' Business-layer gateway for cash-divergence type records: it builds a BancoDeDados for the chosen
' system module, runs a permission gate, then either reads rows through a DAL from FabricaDeDados
' and maps them into TipoDivergenciaCaixaBO objects, or hands BO objects the shared BancoDeDados
' and asks them to persist themselves. Public methods open and close the connection around each
' call, while the Friend _consultar and _obter expect the connection to be handled by their
' caller. The list overloads of Salvar and Excluir run inside a new TransactionScope, so the items
' either all commit or none do. Each entry point calls the permission gate before it reads from or
' writes to the DAL or a BO.
Imports System.Transactions
Imports BriviLio.Valor.Comum
Public Class TipoDivergenciaCaixaBP
    ''' <summary>
    ''' Database handle shared with every BO this class creates, reads or saves; each public method
    ''' opens and closes it around its own work.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO


    ''' <summary>
    ''' Always throws, so an instance can only exist with a module and a user supplied.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoDivergenciaCaixaBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each of the eleven listed modules gets a BancoDeDados for that same module, with an empty
    ''' second argument. A module not among the cases leaves _BDados as Nothing, so the first call
    ''' that uses BDados would raise a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.BDESK
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BDESK, "")
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.CARGAS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CARGAS, "")
            Case Enumerador.ModuloSistema.RELACIONAMENTO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.RELACIONAMENTO, "")
            Case Enumerador.ModuloSistema.DELIVERY
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DELIVERY, "")
            Case Enumerador.ModuloSistema.MATRIZ_FILIAL
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MATRIZ_FILIAL, "")
            Case Enumerador.ModuloSistema.BPO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BPO, "")
            Case Enumerador.ModuloSistema.ADMINISTRATIVO
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ADMINISTRATIVO, "")
            Case Enumerador.ModuloSistema.CTE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.CTE, "")
            Case Enumerador.ModuloSistema.NFE
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFE, "")
            Case Enumerador.ModuloSistema.POS
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.POS, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of building a new one. This lets code
    ''' in the same assembly share its connection, which the Friend _consultar and _obter rely on
    ''' because they never open it themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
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
    Public Event AndamentoTipoDivergenciaCaixa(ByVal DsAndamento As String)
    ''' <summary>
    ''' Efetua consulta dos dados de TipoDivergenciaCaixa e retorna para o cliente 
    ''' </summary>
    ''' <param name="CdTipoDivergenciaCaixa">Codigo do objeto TipoDivergenciaCaixa</param>
    ''' <param name="DsDivergenciaCaixa">Descrição da divergência do caixa ao fechar</param>
    ''' <param name="NoNaturezaDivergencia">Numero que identifica a natureza da divergência Ex. 1 = caixa inferior ao teórico valor a pagar</param>
    ''' <returns>Listagem de objetos do tipo TipoDivergenciaCaixaBO</returns>
    Public Function Consultar(Optional ByVal CdTipoDivergenciaCaixa As Int32 = 0, Optional ByVal DsDivergenciaCaixa As String = "", Optional ByVal NoNaturezaDivergencia As Int32 = 0) As List(Of TipoDivergenciaCaixaBO)
        ' The three filters reach the DAL unchanged. Any filtering, including how 0 and "" are
        ' treated, happens there. This method only maps the returned rows.
        Dim TipoDivergenciaCaixaDAO As ITipoDivergenciaCaixaDAL = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim TipoDivergenciaCaixaBOCol As New List(Of TipoDivergenciaCaixaBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this same BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rdr = TipoDivergenciaCaixaDAO._consultar(BDados, CdTipoDivergenciaCaixa, DsDivergenciaCaixa, NoNaturezaDivergencia)
            ' Each row becomes a new BO bound to the same BDados. With no rows the loop never
            ' runs, and an empty list is returned rather than Nothing.
            While rdr.Read()

                Dim TipoDivergenciaCaixa As New TipoDivergenciaCaixaBO(BDados)
                With TipoDivergenciaCaixa
                    ' Every column is tested for DBNull before it is copied, so the BO never holds
                    ' DBNull. For example, a row with a null Ds_NaturezaDivergencia yields
                    ' DsNaturezaDivergencia = "", and a null No_CheckSum yields 0.
                    If rdr("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then .CdTipoDivergenciaCaixa = rdr("Cd_TipoDivergenciaCaixa") Else .CdTipoDivergenciaCaixa = 0
                    If rdr("Ds_DivergenciaCaixa") IsNot DBNull.Value Then .DsDivergenciaCaixa = rdr("Ds_DivergenciaCaixa") Else .DsDivergenciaCaixa = String.Empty
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then .icSincronizado = rdr("Ic_Sincronizado") Else .icSincronizado = False
                    If rdr("No_NaturezaDivergencia") IsNot DBNull.Value Then .NoNaturezaDivergencia = rdr("No_NaturezaDivergencia") Else .NoNaturezaDivergencia = 0
                    If rdr("Ds_NaturezaDivergencia") IsNot DBNull.Value Then .DsNaturezaDivergencia = rdr("Ds_NaturezaDivergencia") Else .DsNaturezaDivergencia = String.Empty
                    If rdr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = rdr("No_CheckSum") Else .NoCheckSum = 0
                End With
                TipoDivergenciaCaixaBOCol.Add(TipoDivergenciaCaixa)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, so the connection opened at the top is closed
            ' whatever happens, and the reader is closed if it was obtained.
            BDados.FecharConexao()
            If rdr IsNot Nothing Then rdr.Close()
        End Try

        Return TipoDivergenciaCaixaBOCol

    End Function
    ''' <summary>
    ''' Efetua consulta dos dados de TipoDivergenciaCaixa e retorna para o cliente 
    ''' </summary>
    ''' <param name="CdTipoDivergenciaCaixa">Codigo do objeto TipoDivergenciaCaixa</param>
    ''' <returns>Objeto do tipo TipoDivergenciaCaixaBO</returns>
    Public Function Obter(ByRef CdTipoDivergenciaCaixa As Int32) As TipoDivergenciaCaixaBO
        ' A zero code is rejected before any connection is opened, so zero can never be looked up
        ' as a real key.
        If CdTipoDivergenciaCaixa = 0 Then
            Throw New Exception("Erro na consulta da TipoDivergenciaCaixa, não foi informado o código para pesquisa")
        End If
        Dim TipoDivergenciaCaixaDAO As ITipoDivergenciaCaixaDAL = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL
        Dim rdr As Common.DbDataReader
        Dim TipoDivergenciaCaixa As TipoDivergenciaCaixaBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rdr = TipoDivergenciaCaixaDAO._obter(BDados, CdTipoDivergenciaCaixa)
            ' Only the first row is read. If the DAL returns no row, the method returns Nothing,
            ' so callers must check for Nothing before using the result.
            If rdr.Read() Then
                TipoDivergenciaCaixa = New TipoDivergenciaCaixaBO(BDados)
                With TipoDivergenciaCaixa
                    If rdr("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then .CdTipoDivergenciaCaixa = rdr("Cd_TipoDivergenciaCaixa") Else .CdTipoDivergenciaCaixa = 0
                    If rdr("Ds_DivergenciaCaixa") IsNot DBNull.Value Then .DsDivergenciaCaixa = rdr("Ds_DivergenciaCaixa") Else .DsDivergenciaCaixa = String.Empty
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then .icSincronizado = rdr("Ic_Sincronizado") Else .icSincronizado = False
                    If rdr("No_NaturezaDivergencia") IsNot DBNull.Value Then .NoNaturezaDivergencia = rdr("No_NaturezaDivergencia") Else .NoNaturezaDivergencia = 0
                    If rdr("Ds_NaturezaDivergencia") IsNot DBNull.Value Then .DsNaturezaDivergencia = rdr("Ds_NaturezaDivergencia") Else .DsNaturezaDivergencia = String.Empty
                    If rdr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = rdr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rdr IsNot Nothing Then rdr.Close()
        End Try

        Return TipoDivergenciaCaixa

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados, so the caller owns the
    ''' connection's lifetime. This lets it run inside work that already has the connection open,
    ''' such as a BP built with the Friend constructor.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoDivergenciaCaixa As Int32 = 0, Optional ByVal DsDivergenciaCaixa As String = "", Optional ByVal NoNaturezaDivergencia As Int32 = 0) As List(Of TipoDivergenciaCaixaBO)
        Dim TipoDivergenciaCaixaDAO As ITipoDivergenciaCaixaDAL = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL
        Dim rdr As Common.DbDataReader = Nothing
        Dim TipoDivergenciaCaixaBOCol As New List(Of TipoDivergenciaCaixaBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rdr = TipoDivergenciaCaixaDAO._consultar(BDados, CdTipoDivergenciaCaixa, DsDivergenciaCaixa, NoNaturezaDivergencia)
            While rdr.Read()

                Dim TipoDivergenciaCaixa As New TipoDivergenciaCaixaBO(BDados)
                With TipoDivergenciaCaixa
                    If rdr("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then .CdTipoDivergenciaCaixa = rdr("Cd_TipoDivergenciaCaixa") Else .CdTipoDivergenciaCaixa = 0
                    If rdr("Ds_DivergenciaCaixa") IsNot DBNull.Value Then .DsDivergenciaCaixa = rdr("Ds_DivergenciaCaixa") Else .DsDivergenciaCaixa = String.Empty
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then .icSincronizado = rdr("Ic_Sincronizado") Else .icSincronizado = False
                    If rdr("No_NaturezaDivergencia") IsNot DBNull.Value Then .NoNaturezaDivergencia = rdr("No_NaturezaDivergencia") Else .NoNaturezaDivergencia = 0
                    If rdr("Ds_NaturezaDivergencia") IsNot DBNull.Value Then .DsNaturezaDivergencia = rdr("Ds_NaturezaDivergencia") Else .DsNaturezaDivergencia = String.Empty
                    If rdr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = rdr("No_CheckSum") Else .NoCheckSum = 0
                End With
                TipoDivergenciaCaixaBOCol.Add(TipoDivergenciaCaixa)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection is left in whatever state the caller
            ' had it.
            If rdr IsNot Nothing Then rdr.Close()
        End Try

        Return TipoDivergenciaCaixaBOCol

    End Function
    ''' <summary>
    ''' Efetua consulta dos dados de TipoDivergenciaCaixa e retorna para o cliente 
    ''' </summary>
    ''' <param name="CdTipoDivergenciaCaixa">Codigo do objeto TipoDivergenciaCaixa</param>
    ''' <returns>Objeto do tipo TipoDivergenciaCaixaBO</returns>
    Friend Function _obter(ByRef CdTipoDivergenciaCaixa As Int32) As TipoDivergenciaCaixaBO
        ' Same zero-code guard as Obter. Like _consultar, it leaves opening and closing the
        ' connection to the caller.
        If CdTipoDivergenciaCaixa = 0 Then
            Throw New Exception("Erro na consulta da TipoDivergenciaCaixa, não foi informado o código para pesquisa")
        End If
        Dim TipoDivergenciaCaixaDAO As ITipoDivergenciaCaixaDAL = FabricaDeDados.FabricarTipoDivergenciaCaixaDAL
        Dim rdr As Common.DbDataReader
        Dim TipoDivergenciaCaixa As TipoDivergenciaCaixaBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rdr = TipoDivergenciaCaixaDAO._obter(BDados, CdTipoDivergenciaCaixa)
            ' Returns Nothing when no row matches, exactly like Obter.
            If rdr.Read() Then
                TipoDivergenciaCaixa = New TipoDivergenciaCaixaBO(BDados)
                With TipoDivergenciaCaixa
                    If rdr("Cd_TipoDivergenciaCaixa") IsNot DBNull.Value Then .CdTipoDivergenciaCaixa = rdr("Cd_TipoDivergenciaCaixa") Else .CdTipoDivergenciaCaixa = 0
                    If rdr("Ds_DivergenciaCaixa") IsNot DBNull.Value Then .DsDivergenciaCaixa = rdr("Ds_DivergenciaCaixa") Else .DsDivergenciaCaixa = String.Empty
                    If rdr("Ic_Sincronizado") IsNot DBNull.Value Then .icSincronizado = rdr("Ic_Sincronizado") Else .icSincronizado = False
                    If rdr("No_NaturezaDivergencia") IsNot DBNull.Value Then .NoNaturezaDivergencia = rdr("No_NaturezaDivergencia") Else .NoNaturezaDivergencia = 0
                    If rdr("Ds_NaturezaDivergencia") IsNot DBNull.Value Then .DsNaturezaDivergencia = rdr("Ds_NaturezaDivergencia") Else .DsNaturezaDivergencia = String.Empty
                    If rdr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = rdr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rdr IsNot Nothing Then rdr.Close()
        End Try

        Return TipoDivergenciaCaixa

    End Function
    ''' <summary>
    ''' Salva a coleção de objetos do tipo TipoDivergenciaCaixa no Banco de Dados
    ''' </summary>
    ''' <param name="TipoDivergenciaCaixaBO">Coleção de objetos do tipo TipoDivergenciaCaixaBO</param>
    Public Sub Salvar(ByRef TipoDivergenciaCaixaBO As List(Of TipoDivergenciaCaixaBO))
        ' The permission check uses its own short-lived connection, which is closed before the
        ' scope starts. The connection used for the writes is then opened only after the
        ' TransactionScope exists, so the writes can take part in the ambient transaction.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even if the caller already has one. This save
            ' therefore commits or rolls back independently of any outer transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoDivergenciaCaixa As TipoDivergenciaCaixaBO In TipoDivergenciaCaixaBO
                    ' Only items whose FoiAtualizado is true are written. A list with no changed
                    ' items does no writes, but the scope is still completed.
                    If TipoDivergenciaCaixa.FoiAtualizado Then
                        ' The BO is rebound to this BP's handle before _salvar, so it writes
                        ' through the connection opened inside the scope, not through whatever
                        ' handle it was created with.
                        TipoDivergenciaCaixa.DefinirBDados(BDados)
                        TipoDivergenciaCaixa._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned normally. If any item throws, Using
                ' disposes the scope without Complete, and all writes from this call are rolled
                ' back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Salva um objeto do tipo TipoDivergenciaCaixa no Banco de Dados
    ''' </summary>
    ''' <param name="TipoDivergenciaCaixaBO">Objeto do tipo TipoDivergenciaCaixaBO</param>
    Public Sub Salvar(ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' The single-object save also runs in its own RequiresNew transaction. Unlike the list
            ' overload, it does not test FoiAtualizado and always calls _salvar.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoDivergenciaCaixaBO.DefinirBDados(BDados)
                TipoDivergenciaCaixaBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Retorna um objeto do tipo TipoDivergenciaCaixaBO para inserção no Banco de Dados 
    ''' </summary>
    ''' <returns>Objeto do tipo TipoDivergenciaCaixaBO</returns>
    Public Function Novo() As TipoDivergenciaCaixaBO
        ' Checks the "Alterar" permission, not "Incluir". The connection is opened only for that
        ' check. The returned BO is bound to BDados, which the Finally closes after the return
        ' value has been built.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New TipoDivergenciaCaixaBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Incluir o objeto TipoDivergenciaCaixaBO no Banco de Dados
    ''' </summary>
    ''' <param name="TipoDivergenciaCaixa">Objeto do tipo TipoDivergenciaCaixaBO</param>
    Public Function Incluir(ByRef TipoDivergenciaCaixa As TipoDivergenciaCaixaBO) As Int32
        ' Runs without a TransactionScope, so _incluir's writes are not wrapped in a transaction
        ' here. The Int32 result is whatever _incluir returns, computed before the Finally closes
        ' the connection.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoDivergenciaCaixa.DefinirBDados(BDados)
            Return TipoDivergenciaCaixa._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Alterar o objeto TipoDivergenciaCaixaBO no Banco de Dados
    ''' </summary>
    ''' <param name="TipoDivergenciaCaixa">Objeto do tipo TipoDivergenciaCaixaBO</param>
    Public Sub Alterar(ByRef TipoDivergenciaCaixa As TipoDivergenciaCaixaBO)
        ' Same open, check, rebind, act and close pattern as Incluir, also without a transaction
        ' scope.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoDivergenciaCaixa.DefinirBDados(BDados)
            TipoDivergenciaCaixa._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Exclui uma listagem de objetos TipoDivergenciaCaixaBO no Banco de Dados 
    ''' </summary>
    ''' <param name="TipoDivergenciaCaixaBO">Colecao de Objetos</param>
    Public Sub Excluir(ByRef TipoDivergenciaCaixaBO As List(Of TipoDivergenciaCaixaBO), Optional IcSincronizando As Boolean = False)

        ' Every item in the list is deleted, with no FoiAtualizado filter. If any _excluir throws,
        ' the scope is not completed, and the deletions already made for this list are rolled
        ' back.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoDivergenciaCaixa As TipoDivergenciaCaixaBO In TipoDivergenciaCaixaBO
                    TipoDivergenciaCaixa.DefinirBDados(BDados)
                    TipoDivergenciaCaixa._excluir()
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
    ''' funcao para exclusao de registro da tabela TipoDivergenciaCaixaBO
    ''' </summary>
    ''' <param name="IcSincronizando">Diz se o processo esta em curso de sincronizacao ou nao, o"valor default e False"</param>
    Public Sub Excluir(ByRef TipoDivergenciaCaixaBO As TipoDivergenciaCaixaBO, Optional IcSincronizando As Boolean = False)
        ' Single-object delete in its own RequiresNew transaction, following the same
        ' close-then-reopen order as the list overload so that the delete connection is opened
        ' inside the scope.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                TipoDivergenciaCaixaBO.DefinirBDados(BDados)
                TipoDivergenciaCaixaBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Gatekeeper for every public and Friend entry point, keyed by an exact method-name string.
    ''' Callers must pass one of the listed names; any other string throws instead of returning
    ''' False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim blnValidado As Boolean = False
        ' Needs BDados to be usable, which is why each public method opens the connection before
        ' calling this function.
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Five names are accepted: "Consultar", "Incluir", "Alterar", "Excluir" and "Impremir",
        ' and each one sets blnValidado to True.
        Select Case dsMetodo
            Case "Consultar"
                blnValidado = True

            Case "Incluir"
                blnValidado = True

            Case "Alterar"
                blnValidado = True

            Case "Excluir"
                blnValidado = True

            Case "Impremir"
                blnValidado = True

            Case Else
                ' For an unlisted name, for example "Salvar", the message reads "O usuário não tem
                ' permissão para modulo  : Salvar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
        ' Every accepted case sets True and every other name throws, so this function never
        ' returns False. The "Not _acessoPermitido" branches in callers are never taken for the
        ' listed names.
        Return blnValidado
    End Function

End Class
