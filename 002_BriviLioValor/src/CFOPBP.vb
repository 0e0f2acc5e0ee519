' Acts as the business-layer entry point for CFOP records. It picks or receives a BancoDeDados
' connection, checks the caller's permission through _acessoPermitido, then either reads rows
' through the ICFOPDAL built by FabricaDeDados and maps them into CFOPBO objects, or gives each
' CFOPBO the shared connection and lets it persist itself. Public methods open and close the
' connection around their own work. The Friend methods _consultar and _obter expect the caller to
' have opened it already. Batch save and delete reopen the connection inside a TransactionScope,
' so the changes are committed together or not at all.
Imports BriviLio.Valor.Comum
Public Class CFOPBP
#Region "Atributos"
    ''' <summary>
    ''' Connection handle shared by every method here and passed to each CFOPBO, so that reads,
    ''' permission checks and writes all use the same BancoDeDados instance.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' User identity kept for the object's lifetime; every permission check passes it to
    ''' Contexto._obterUsuario.
    ''' </summary>
    Dim _usuarioVO As UsuarioVO
#End Region
#Region "Construtores"
    ''' <summary>
    ''' Always throws, so a CFOPBP can only be built with a module or with an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CFOPBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, always with an empty second argument; a module
    ''' value not listed leaves _BDados as Nothing, and the first later use of BDados then fails
    ''' with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Faturamento_teste
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento_teste, "")
            Case Enumerador.ModuloSistema.Faturamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas, "")
            Case Enumerador.ModuloSistema.Financeiro_teste
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro_teste, "")
            Case Enumerador.ModuloSistema.Contabilidade
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabilidade, "")
            Case Enumerador.ModuloSistema.ControleDeVeiculos
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.ControleDeVeiculos, "")
            Case Enumerador.ModuloSistema.EstoqueLojas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.EstoqueLojas, "")
            Case Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.VeiculosWEB
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.VeiculosWEB, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados owned by another component instead of creating one; this is the
    ''' natural partner of _consultar and _obter, which rely on that caller-managed connection being
    ''' open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region
#Region "Propriedades"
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
#End Region
#Region "Eventos"

    Public Event AndamentoCFOP(ByVal DsAndamento As String)
#End Region
#Region "Métodos"

    ''' <summary>
    ''' Both bounds default to 0 and go to the data layer unchanged; the result is an empty list,
    ''' not Nothing, when the reader yields no rows.
    ''' </summary>
    Public Function Consultar(Optional CdCfopInicial As Integer = 0, Optional CdCfopFinal As Integer = 0) As List(Of CFOPBO)
        Dim _DAO As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim readerGenerico As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of CFOPBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            readerGenerico = _DAO._consultar(BDados, CdCfopInicial, CdCfopFinal)
            While readerGenerico.Read
                ' Each record is built with BDados so that it can later be saved or deleted
                ' through the same connection.
                Dim _CFOP As CFOPBO = New CFOPBO(BDados)
                With _CFOP
                    ' A NULL column becomes a neutral default instead of raising a cast error: 0
                    ' for numbers, String.Empty for Ds_Cfop, and False for the Ic_ flags; for
                    ' example a row whose Ds_Cfop is NULL gives DsCfop = "".
                    If Not readerGenerico("Cd_Cfop") Is DBNull.Value Then .CdCfop = readerGenerico("Cd_Cfop") Else .CdCfop = 0
                    If Not readerGenerico("Ds_Cfop") Is DBNull.Value Then .DsCfop = readerGenerico("Ds_Cfop") Else .DsCfop = String.Empty
                    If Not readerGenerico("Ic_GeraCreditoIcms") Is DBNull.Value Then .IcGeraCreditoIcms = readerGenerico("Ic_GeraCreditoIcms") Else .IcGeraCreditoIcms = False
                    If Not readerGenerico("Ic_GeraCreditoPisCofins") Is DBNull.Value Then .IcGeraCreditoPisCofins = readerGenerico("Ic_GeraCreditoPisCofins") Else .IcGeraCreditoPisCofins = False
                    If Not readerGenerico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = readerGenerico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not readerGenerico("No_NaturezaPisCofins") Is DBNull.Value Then .NoNaturezaPisCofins = readerGenerico("No_NaturezaPisCofins") Else .NoNaturezaPisCofins = 0
                    If Not readerGenerico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = readerGenerico("No_CheckSum") Else .NoCheckSum = 0
                End With
                lista.Add(_CFOP)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on both success and failure, so the connection opened above is always closed;
            ' the reader is closed only if the data layer actually returned one.
            BDados.FecharConexao()
            If Not readerGenerico Is Nothing Then
                readerGenerico.Close()
            End If
        End Try
        Return lista
    End Function

    ''' <summary>
    ''' A code of 0 is rejected before any database access; only the first row the reader returns is
    ''' mapped, and the result is Nothing when no row matches.
    ''' </summary>
    Public Function Obter(ByRef CdCfop As Integer) As CFOPBO
        If CdCfop = 0 Then
            Throw New Exception("Erro na consulta da CFOP, não foi informado o código para pesquisa")
        End If
        Dim _DAO As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim readerGenerico As System.Data.Common.DbDataReader
        Dim _CFOP As CFOPBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            readerGenerico = _DAO._obter(BDados, CdCfop)

            If readerGenerico.Read Then
                _CFOP = New CFOPBO(BDados)
                With _CFOP
                    If Not readerGenerico("Cd_Cfop") Is DBNull.Value Then .CdCfop = readerGenerico("Cd_Cfop") Else .CdCfop = 0
                    If Not readerGenerico("Ds_Cfop") Is DBNull.Value Then .DsCfop = readerGenerico("Ds_Cfop") Else .DsCfop = String.Empty
                    If Not readerGenerico("Ic_GeraCreditoIcms") Is DBNull.Value Then .IcGeraCreditoIcms = readerGenerico("Ic_GeraCreditoIcms") Else .IcGeraCreditoIcms = False
                    If Not readerGenerico("Ic_GeraCreditoPisCofins") Is DBNull.Value Then .IcGeraCreditoPisCofins = readerGenerico("Ic_GeraCreditoPisCofins") Else .IcGeraCreditoPisCofins = False
                    If Not readerGenerico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = readerGenerico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not readerGenerico("No_NaturezaPisCofins") Is DBNull.Value Then .NoNaturezaPisCofins = readerGenerico("No_NaturezaPisCofins") Else .NoNaturezaPisCofins = 0
                    If Not readerGenerico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = readerGenerico("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not readerGenerico Is Nothing Then
                readerGenerico.Close()
            End If
        End Try
        Return _CFOP
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection; the caller must
    ''' already hold BDados open, and only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional CdCfopInicial As Integer = 0, Optional CdCfopFinal As Integer = 0) As List(Of CFOPBO)
        Dim _DAO As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim readerGenerico As System.Data.Common.DbDataReader = Nothing
        Dim lista As New List(Of CFOPBO)
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            readerGenerico = _DAO._consultar(BDados, CdCfopInicial, CdCfopFinal)
            While readerGenerico.Read
                Dim _CFOP As CFOPBO = New CFOPBO(BDados)
                With _CFOP
                    If Not readerGenerico("Cd_Cfop") Is DBNull.Value Then .CdCfop = readerGenerico("Cd_Cfop") Else .CdCfop = 0
                    If Not readerGenerico("Ds_Cfop") Is DBNull.Value Then .DsCfop = readerGenerico("Ds_Cfop") Else .DsCfop = String.Empty
                    If Not readerGenerico("Ic_GeraCreditoIcms") Is DBNull.Value Then .IcGeraCreditoIcms = readerGenerico("Ic_GeraCreditoIcms") Else .IcGeraCreditoIcms = False
                    If Not readerGenerico("Ic_GeraCreditoPisCofins") Is DBNull.Value Then .IcGeraCreditoPisCofins = readerGenerico("Ic_GeraCreditoPisCofins") Else .IcGeraCreditoPisCofins = False
                    If Not readerGenerico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = readerGenerico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not readerGenerico("No_NaturezaPisCofins") Is DBNull.Value Then .NoNaturezaPisCofins = readerGenerico("No_NaturezaPisCofins") Else .NoNaturezaPisCofins = 0
                    If Not readerGenerico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = readerGenerico("No_CheckSum") Else .NoCheckSum = 0
                End With
                lista.Add(_CFOP)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If Not readerGenerico Is Nothing Then
                readerGenerico.Close()
            End If
        End Try
        Return lista
    End Function
    ''' <summary>
    ''' Same as Obter but without connection handling, for use inside an operation that already owns
    ''' an open BDados; it returns Nothing when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdCfop As Integer) As CFOPBO
        If CdCfop = 0 Then
            Throw New Exception("Erro na consulta da CFOP, não foi informado o código para pesquisa")
        End If
        Dim _DAO As ICFOPDAL = FabricaDeDados.FabricarCFOPDAL()
        Dim readerGenerico As System.Data.Common.DbDataReader
        Dim _CFOP As CFOPBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            readerGenerico = _DAO._obter(BDados, CdCfop)

            If readerGenerico.Read Then
                _CFOP = New CFOPBO(BDados)
                With _CFOP
                    If Not readerGenerico("Cd_Cfop") Is DBNull.Value Then .CdCfop = readerGenerico("Cd_Cfop") Else .CdCfop = 0
                    If Not readerGenerico("Ds_Cfop") Is DBNull.Value Then .DsCfop = readerGenerico("Ds_Cfop") Else .DsCfop = String.Empty
                    If Not readerGenerico("Ic_GeraCreditoIcms") Is DBNull.Value Then .IcGeraCreditoIcms = readerGenerico("Ic_GeraCreditoIcms") Else .IcGeraCreditoIcms = False
                    If Not readerGenerico("Ic_GeraCreditoPisCofins") Is DBNull.Value Then .IcGeraCreditoPisCofins = readerGenerico("Ic_GeraCreditoPisCofins") Else .IcGeraCreditoPisCofins = False
                    If Not readerGenerico("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = readerGenerico("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not readerGenerico("No_NaturezaPisCofins") Is DBNull.Value Then .NoNaturezaPisCofins = readerGenerico("No_NaturezaPisCofins") Else .NoNaturezaPisCofins = 0
                    If Not readerGenerico("No_CheckSum") Is DBNull.Value Then .NoCheckSum = readerGenerico("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not readerGenerico Is Nothing Then
                readerGenerico.Close()
            End If
        End Try
        Return _CFOP
    End Function
    ''' <summary>
    ''' The permission is checked on a short-lived connection, which is then closed so it can be
    ''' reopened inside the new transaction scope; if any _salvar throws, scope.Complete is skipped
    ''' and disposing the scope rolls the whole batch back before the exception is rethrown.
    ''' </summary>
    Public Sub Salvar(ByRef CFOPBO As List(Of CFOPBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closing here means the AbrirConexao inside the scope opens the connection while the
            ' ambient transaction is active, so the saves below take part in that transaction.
            BDados.FecharConexao()
            'criar um escopo de transação
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'abre a conexão
                BDados.AbrirConexao()
                'percorre a lista de CFOPs
                For Each bo In CFOPBO
                    'se o objeto foi alterado
                    If bo.FoiAtualizado Then
                        ' Each item is pointed at this object's connection, which is open inside
                        ' the scope, whatever BancoDeDados it carried before; items whose
                        ' FoiAtualizado is False are skipped, so an unchanged list commits an
                        ' empty transaction.
                        bo.DefinirBDados(BDados)
                        'salva
                        bo._salvar()
                    End If
                Next
                'completa a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the record without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef CFOPBO As CFOPBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            'Criar um escopo de transação
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abre a conexão
                BDados.AbrirConexao()
                'salva
                CFOPBO.DefinirBDados(BDados)
                ' Any exception here leaves the scope incomplete, so the transaction is rolled
                ' back when the Using block disposes it.
                CFOPBO._salvar()
                'completa a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Requires the "Incluir" permission but writes nothing; it only returns an unsaved CFOPBO
    ''' already bound to this connection.
    ''' </summary>
    Public Function Novo() As CFOPBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New CFOPBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs without a TransactionScope and returns whatever CFOPBO._incluir returns; the Finally
    ''' block closes the connection after that value has been computed.
    ''' </summary>
    Public Function Incluir(ByRef CFOP As CFOPBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            CFOP.DefinirBDados(BDados)
            Return CFOP._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Calls _alterar directly instead of _salvar, and runs outside any transaction scope.
    ''' </summary>
    Public Sub Alterar(ByRef CFOP As CFOPBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CFOP.DefinirBDados(BDados)
            CFOP._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Every item is deleted, with no FoiAtualizado filter; the shared scope makes the deletions
    ''' all-or-nothing, because a failure on any item skips scope.Complete.
    ''' </summary>
    Public Sub Excluir(ByRef CFOPBO As List(Of CFOPBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            'Criar um escopo de transação
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abre a conexão
                BDados.AbrirConexao()
                ' An empty list still opens and completes a transaction with no deletions.
                For Each bo In CFOPBO
                    'Excluir o objeto
                    bo.DefinirBDados(BDados)
                    bo._excluir()
                Next
                'Completa a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as the list overload: check on a short connection, close, then
    ''' reopen and delete one record inside a RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef CFOPBO As CFOPBO, Optional IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            'Criar um escopo de transação
            Using scope As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abre a conexão
                BDados.AbrirConexao()
                'Excluir o objeto
                CFOPBO.DefinirBDados(BDados)
                ' A failure here leaves the scope incomplete, so disposing it rolls the deletion
                ' back before the exception is rethrown.
                CFOPBO._excluir()
                'Completa a transação
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario on every call, using the connection the caller
    ''' has opened; each of the five named operations yields True, and any other name throws instead
    ''' of returning False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        _acessoPermitido = False
        Dim _UsuarioBO As UsuarioBO
        '   Obtém o usuário
        _UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        '   Nesse ponto, temos todas as informações do usuário
        Select Case dsMetodo
            ' This is the only name used by Consultar, Obter, _consultar and _obter.
            Case "Consultar"
                '   Avalia permissão de consulta;
                _acessoPermitido = True
            Case "Incluir"
                '   Avalia permissão de inclusão;
                _acessoPermitido = True
            ' Both Salvar overloads ask for "Alterar", not for a separate save permission.
            Case "Alterar"
                '   Avalia permissão de alteração;
                _acessoPermitido = True
            Case "Excluir"
                '   Avalia permissão de exclusão;
                _acessoPermitido = True
            Case "Impremir"
                '   Avalia permissão de Impressão;
                _acessoPermitido = True
            Case Else
                ' The operation name ends up in the message; for example dsMetodo = "Salvar" gives
                ' "O usuário não tem permissão para modulo  : Salvar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
    End Function
#End Region

End Class
