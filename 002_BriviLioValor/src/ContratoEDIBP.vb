' Business process for ContratoEDI records. It checks the caller's permission, reads rows through
' an IContratoEDIDAL built by FabricaDeDados into ContratoEDIBO objects, and hands writes to the
' BOs themselves. Every method works on one shared BancoDeDados. The public methods open and close
' it around their own work. The Friend _consultar and _obter expect the caller to have opened it
' already. Both Salvar overloads and both Excluir overloads check permission on a connection they
' close first. They then reopen it inside a new TransactionScope, give that BancoDeDados to each
' BO through DefinirBDados, and call the BO's internal save or delete.
Imports System.Transactions

''' <remarks>
''' Sobre o Business Process de ContratoEDI
''' </remarks>
Public Class ContratoEDIBP

#Region "Atributos da Classe"

    ''' <summary>
    ''' The single BancoDeDados that every method opens and closes and passes to each BO, so a BP
    ''' and the BOs it returns or handles share one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO


#End Region

#Region "Delegates "

    ''' <summary>
    ''' Signature for the AndamentoContratoEDI event, whose listeners receive one String argument.
    ''' </summary>
    Public Delegate Sub AndamentoContratoEDIEventHandler(DsAndamento As String)

    Public Event AndamentoContratoEDI As AndamentoContratoEDIEventHandler
#End Region

#Region "Construtores da Classe"

    ''' <summary>
    ''' Always throws, so a BP can only be built with a module and a user, or internally from an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ContratoEDIBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the same module it is given, with an empty second argument. A
    ''' module value not listed in the Select leaves _BDados as Nothing, so every later method fails
    ''' on its first use of BDados.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.BriviLioCurta
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioCurta, "")
            Case Comum.Enumerador.ModuloSistema.BriviLioEDI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.BriviLioEDI, "")
            Case Comum.Enumerador.ModuloSistema.FiscalAnotaAi
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FiscalAnotaAi, "")
            Case Comum.Enumerador.ModuloSistema.Perfil
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Perfil, "")
            Case Comum.Enumerador.ModuloSistema.FiscalPadrao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FiscalPadrao, "")
            Case Comum.Enumerador.ModuloSistema.ValorMovelVendas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMovelVendas, "")
            Case Comum.Enumerador.ModuloSistema.ValorMovelVendasFinanceiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMovelVendasFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.ValorMovelFinanceiroPostgre
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMovelFinanceiroPostgre, "")
            Case Comum.Enumerador.ModuloSistema.ValorMovelInvetario
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMovelInvetario, "")
            Case Comum.Enumerador.ModuloSistema.ValorMovelLaudoTecnico
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMovelLaudoTecnico, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one. This suits _consultar and _obter,
    ''' which never open or close the connection themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)

        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Propriedades"

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property


    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region


#Region "Funções"
    ''' <remarks>
    ''' Consultar uma lista de ContratoEDI  
    ''' </remarks>
    Public Function Consultar(Optional CdAdministradoraCartaoEDI As Integer = Nothing _
        , Optional CdBandeiraCartaoEDI As Integer = -1 _
        , Optional CdPessoaUsuaria As Integer = Nothing _
        , Optional DtInicioUtilizacaoEDIInicial As Date = Nothing _
        , Optional DtInicioUtilizacaoEDIFinal As Date = Nothing _
        ) As List(Of ContratoEDIBO)

        ' Optional arguments reach the DAL unchanged: 0 for the Integer codes defaulted with
        ' Nothing, -1 for the bandeira code, and Date.MinValue for both dates. How those values
        ' act as filters is decided inside the DAL.
        Dim IContratoEDIDAL As IContratoEDIDAL = FabricaDeDados.FabricarContratoEDIDAL
        Dim _dr As System.Data.Common.DbDataReader = Nothing
        Dim ContratoEDIBOs As New List(Of ContratoEDIBO)

        Try

            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this same BDados.
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = IContratoEDIDAL._consultar(Me.BDados, CdAdministradoraCartaoEDI _
                , CdBandeiraCartaoEDI _
                , CdPessoaUsuaria _
                , DtInicioUtilizacaoEDIInicial _
                , DtInicioUtilizacaoEDIFinal _
            )

            ' Each row becomes a new BO bound to this BDados. DBNull columns become 0, False or
            ' Date.MinValue, so a null in the database reads the same as a stored zero or False.
            While _dr.Read()
                Dim varContratoEDIBO As ContratoEDIBO = New ContratoEDIBO(Me.BDados)
                With varContratoEDIBO
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = _dr("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("Cd_BandeiraCartaoEDI") Is DBNull.Value Then .CdBandeiraCartaoEDI = _dr("Cd_BandeiraCartaoEDI") Else .CdBandeiraCartaoEDI = 0
                    If Not _dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not _dr("Dt_InicioUtilizacaoEDI") Is DBNull.Value Then .DtInicioUtilizacaoEDI = _dr("Dt_InicioUtilizacaoEDI") Else .DtInicioUtilizacaoEDI = Nothing
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = _dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not _dr("Tx_Administracao") Is DBNull.Value Then .TxAdministracao = _dr("Tx_Administracao") Else .TxAdministracao = 0
                    ' Unlike the other columns, No_CheckSum goes through CInt. A fractional value
                    ' is rounded to the nearest integer, and a value outside the Int32 range
                    ' raises OverflowException.
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ContratoEDIBOs.Add(varContratoEDIBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection is closed even when the
            ' permission check or the mapping throws. The reader is closed afterwards only if the
            ' DAL call returned one.
            Me.BDados.FecharConexao()

            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        ' Returns an empty list, never Nothing, when no row matches.
        Return ContratoEDIBOs
    End Function

    ''' <remarks>
    ''' Obtém o ContratoEDI
    ''' </remarks>
    Public Function Obter(ByRef CdAdministradoraCartaoEDI As Integer _
        , ByRef CdBandeiraCartaoEDI As Integer _
        , ByRef CdPessoaUsuaria As Integer _
        ) As ContratoEDIBO

        ' For Integer, "= Nothing" means "= 0", and And evaluates both sides. The call fails only
        ' when both the administradora code and the pessoa code are 0, and the bandeira code is
        ' not checked. For example, (0, 5, 0) throws, while (3, 0, 0) or (0, 0, 7) goes through.
        If CdAdministradoraCartaoEDI = Nothing And CdPessoaUsuaria = Nothing Then

            Throw New Exception("Erro na consulta da ContratoEDI, não foi informado o código para pesquisa")
        End If

        ' Left without an initializer. A reference local still starts as Nothing, so the Finally
        ' check is correct when a failure comes before the DAL call.
        Dim _dr As System.Data.Common.DbDataReader
        Dim IContratoEDIDAL As IContratoEDIDAL = FabricaDeDados.FabricarContratoEDIDAL
        Dim ContratoEDIBO As ContratoEDIBO = Nothing

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = IContratoEDIDAL._obter(Me.BDados,
                    CdAdministradoraCartaoEDI,
                    CdBandeiraCartaoEDI,
                    CdPessoaUsuaria)

            ' Only the first row is read, even if the DAL returns several.
            If _dr.Read() Then
                Dim varContratoEDIBO As ContratoEDIBO = New ContratoEDIBO(Me.BDados)
                With varContratoEDIBO
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = _dr("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("Cd_BandeiraCartaoEDI") Is DBNull.Value Then .CdBandeiraCartaoEDI = _dr("Cd_BandeiraCartaoEDI") Else .CdBandeiraCartaoEDI = 0
                    If Not _dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not _dr("Dt_InicioUtilizacaoEDI") Is DBNull.Value Then .DtInicioUtilizacaoEDI = _dr("Dt_InicioUtilizacaoEDI") Else .DtInicioUtilizacaoEDI = Nothing
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = _dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not _dr("Tx_Administracao") Is DBNull.Value Then .TxAdministracao = _dr("Tx_Administracao") Else .TxAdministracao = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ContratoEDIBO = varContratoEDIBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        ' Nothing when no row matched.
        Return ContratoEDIBO

    End Function

    ''' <exclude />
    Friend Function _consultar(Optional CdAdministradoraCartaoEDI As Integer = Nothing _
        , Optional CdBandeiraCartaoEDI As Integer = -1 _
        , Optional CdPessoaUsuaria As Integer = Nothing _
        , Optional DtInicioUtilizacaoEDIInicial As Date = Nothing _
        , Optional DtInicioUtilizacaoEDIFinal As Date = Nothing _
        ) As List(Of ContratoEDIBO)

        ' Same query and mapping as Consultar, but without opening or closing the connection.
        ' BDados must already be open, for example inside a caller's transaction. The reader is
        ' still closed here.
        Dim IContratoEDIDAL As IContratoEDIDAL = FabricaDeDados.FabricarContratoEDIDAL
        Dim _dr As System.Data.Common.DbDataReader = Nothing
        Dim ContratoEDIBOs As New List(Of ContratoEDIBO)

        Try

            ' The permission check and its user lookup run on the caller's open connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = IContratoEDIDAL._consultar(Me.BDados, CdAdministradoraCartaoEDI _
                , CdBandeiraCartaoEDI _
                , CdPessoaUsuaria _
                , DtInicioUtilizacaoEDIInicial _
                , DtInicioUtilizacaoEDIFinal _
            )

            While _dr.Read()
                Dim varContratoEDIBO As ContratoEDIBO = New ContratoEDIBO(Me.BDados)
                With varContratoEDIBO
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = _dr("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("Cd_BandeiraCartaoEDI") Is DBNull.Value Then .CdBandeiraCartaoEDI = _dr("Cd_BandeiraCartaoEDI") Else .CdBandeiraCartaoEDI = 0
                    If Not _dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not _dr("Dt_InicioUtilizacaoEDI") Is DBNull.Value Then .DtInicioUtilizacaoEDI = _dr("Dt_InicioUtilizacaoEDI") Else .DtInicioUtilizacaoEDI = Nothing
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = _dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not _dr("Tx_Administracao") Is DBNull.Value Then .TxAdministracao = _dr("Tx_Administracao") Else .TxAdministracao = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ContratoEDIBOs.Add(varContratoEDIBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        Return ContratoEDIBOs
    End Function

    ''' <exclude />
    Friend Function _obter(ByRef CdAdministradoraCartaoEDI As Integer _
        , ByRef CdBandeiraCartaoEDI As Integer _
        , ByRef CdPessoaUsuaria As Integer _
        ) As ContratoEDIBO

        ' Same guard as Obter: it throws only when both the administradora and pessoa codes are 0.
        If CdAdministradoraCartaoEDI = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New Exception("Erro na consulta da ContratoEDI, não foi informado o código para pesquisa")
        End If

        Dim _dr As System.Data.Common.DbDataReader
        Dim IContratoEDIDAL As IContratoEDIDAL = FabricaDeDados.FabricarContratoEDIDAL
        Dim ContratoEDIBO As ContratoEDIBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = IContratoEDIDAL._obter(Me.BDados,
                    CdAdministradoraCartaoEDI,
                    CdBandeiraCartaoEDI,
                    CdPessoaUsuaria)

            ' Maps at most one row. The connection is left exactly as the caller had it, and only
            ' the reader is closed in Finally.
            If _dr.Read() Then
                Dim varContratoEDIBO As ContratoEDIBO = New ContratoEDIBO(Me.BDados)
                With varContratoEDIBO
                    If Not _dr("Cd_AdministradoraCartaoEDI") Is DBNull.Value Then .CdAdministradoraCartaoEDI = _dr("Cd_AdministradoraCartaoEDI") Else .CdAdministradoraCartaoEDI = 0
                    If Not _dr("Cd_BandeiraCartaoEDI") Is DBNull.Value Then .CdBandeiraCartaoEDI = _dr("Cd_BandeiraCartaoEDI") Else .CdBandeiraCartaoEDI = 0
                    If Not _dr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = _dr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not _dr("Dt_InicioUtilizacaoEDI") Is DBNull.Value Then .DtInicioUtilizacaoEDI = _dr("Dt_InicioUtilizacaoEDI") Else .DtInicioUtilizacaoEDI = Nothing
                    If Not _dr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = _dr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not _dr("Tx_Administracao") Is DBNull.Value Then .TxAdministracao = _dr("Tx_Administracao") Else .TxAdministracao = 0
                    If Not _dr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(_dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                ContratoEDIBO = varContratoEDIBO
            End If

        Catch ex As Exception
            Throw ex
        Finally

            If Not _dr Is Nothing Then
                _dr.Close()
            End If
        End Try

        Return ContratoEDIBO
    End Function

    ''' <remarks>
    '''  Salva uma Lista de ContratoEDI  
    ''' </remarks>
    Public Sub Salvar(ByRef ContratoEDIBO As List(Of ContratoEDIBO))
        ' Permission is checked on a plain connection, which is closed before the scope starts.
        ' Reopening it inside the scope lets the saves run under that scope.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one. If any _salvar
            ' throws, Complete is skipped, and disposing the scope at End Using rolls back every
            ' item saved in this call.
            Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each varContratoEDIBO As ContratoEDIBO In ContratoEDIBO
                    ' Only BOs reporting FoiAtualizado are saved. Unchanged items keep whatever
                    ' BDados they had and are not touched.
                    If varContratoEDIBO.FoiAtualizado() Then
                        varContratoEDIBO.DefinirBDados(Me.BDados)
                        varContratoEDIBO._salvar()
                    End If
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, and also when the permission check failed
            ' while the first connection was still open.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <remarks>
    '''  Salva um ContratoEDI  
    ''' </remarks>
    Public Sub Salvar(ByRef ContratoEDIBO As ContratoEDIBO)
        ' Same pattern as the list overload. This item is saved without consulting FoiAtualizado.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContratoEDIBO.DefinirBDados(Me.BDados)
                ContratoEDIBO._salvar()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <remarks>
    '''  Cria uma nova instância de ContratoEDI  
    ''' </remarks>
    Public Function Novo() As ContratoEDIBO
        ' Checks the "Incluir" permission and returns an unsaved BO bound to BDados. Finally
        ' closes the connection once the Return value is built, so the BO starts with a closed
        ' connection.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ContratoEDIBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <remarks>
    ''' Inclui uma instância de ContratoEDI
    ''' </remarks>
    Public Function Incluir(ByRef ContratoEDI As ContratoEDIBO) As Integer
        ' No TransactionScope is created here. The Integer returned by the BO's _incluir is passed
        ' straight back, and the connection is closed only after that value is obtained.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ContratoEDI.DefinirBDados(Me.BDados)
            Return ContratoEDI._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <remarks>
    ''' Altera um ContratoEDI
    ''' </remarks>
    Public Sub Alterar(ByRef ContratoEDI As ContratoEDIBO)
        ' Alters the BO on a connection opened here, without a TransactionScope of its own.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ContratoEDI.DefinirBDados(Me.BDados)
            ContratoEDI._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <remarks>
    ''' Exclui uma lista de ContratoEDI
    ''' </remarks>
    Public Sub Excluir(ByRef ContratoEDIBO As List(Of ContratoEDIBO), Optional IcSincronizando As Boolean = False)
        ' Every BO in the list is deleted, with no FoiAtualizado filter. All deletions commit
        ' together or roll back together through the RequiresNew scope.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each varContratoEDIBO As ContratoEDIBO In ContratoEDIBO
                    varContratoEDIBO.DefinirBDados(Me.BDados)
                    varContratoEDIBO._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <remarks>
    ''' Exclui uma instância de ContratoEDI
    ''' </remarks>
    Public Sub Excluir(ByRef ContratoEDIBO As ContratoEDIBO, Optional IcSincronizando As Boolean = False)
        ' Deletes one BO in its own RequiresNew scope. If _excluir throws, Complete is skipped and
        ' the deletion rolls back when the scope is disposed.
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using transacao As TransactionScope = New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                ContratoEDIBO.DefinirBDados(Me.BDados)
                ContratoEDIBO._excluir()
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for the five operation names in the Select. Matching is exact and
    ''' case-sensitive under the default Option Compare Binary. Any other name throws
    ''' ErroGenericoException rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim acessoPermitido As Boolean = False
        ' The user lookup runs before the name is examined, so BDados must be usable on every
        ' check. A failure in Contexto._obterUsuario reaches the caller as an exception.
        Dim vUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
                Exit Select
            Case "Incluir"
                acessoPermitido = True
                Exit Select
            Case "Alterar"
                acessoPermitido = True
                Exit Select
            Case "Excluir"
                acessoPermitido = True
                Exit Select
            Case "Imprimir"
                acessoPermitido = True
                Exit Select
            Case Else
                ' The message carries the unrecognised operation name, which points to a caller
                ' passing a name the Select does not handle.
                Throw New ErroGenericoException($"O usuário não tem permissão para modulo  : {dsMetodo + " procure o suporte técnico"}")
        End Select

        Return acessoPermitido
    End Function

#End Region

End Class
