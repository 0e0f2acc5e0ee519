' Acts as the process layer for cash-flow entry types: it holds one BancoDeDados and one user,
' reads rows through a DAL built by FabricaDeDados into TipoLancamentoFluxoCaixaBO objects, and
' hands writes to each BO's own _salvar, _incluir, _alterar or _excluir after binding the BO to
' this instance's BancoDeDados. Every public operation opens the connection, runs _acessoPermitido
' with an operation name, does its work and closes the connection in Finally. Batch saves and
' deletes run inside a new TransactionScope that is only completed after every item has finished.
' The Friend _consultar and _obter repeat the reads without opening or closing, so they depend on
' a connection the caller has already opened.
Imports System.Transactions

Public Class TipoLancamentoFluxoCaixaBP

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be built by naming a system module or by passing an
    ''' existing BancoDeDados.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoLancamentoFluxoCaixaBP sem informar o módulo do Sistema")
    End Sub


    ''' <summary>
    ''' Builds a BancoDeDados for the chosen module, always with an empty string as the second
    ''' argument; each listed module maps to itself, and a module value not listed in the Select
    ''' leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.APROVA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.APROVA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DROGAFACIL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DROGAFACIL, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.DSG
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.DSG, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FARMAFACIL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FARMAFACIL, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.MSEG
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MSEG, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.RAC
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RAC, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.TEF
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.TEF, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR_WEB_FILIAL_INTEGRA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALOR_WEB_FILIAL_INTEGRA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALORWEB
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.VALORWEB, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONSTRUJA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CONSTRUJA, "")
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GESTOR_AG
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.GESTOR_AG, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this object shares that connection and
    ''' whatever state it is in; Friend keeps this constructor inside the assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region


#Region "Propriedades"

    ''' <summary>
    ''' Single database handle used by every method and passed into each BO this class creates or
    ''' writes; the public methods open and close it, the Friend ones leave that to the caller.
    ''' </summary>
    Private _BDados As BancoDeDados
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' User identity that _acessoPermitido resolves through Contexto._obterUsuario on each
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#End Region


#Region "Eventos"

    Public Event AndamentoTipoLancamentoFluxoCaixa(ByVal DsAndamento As String)

#End Region


#Region "Métodos"

    ''' <summary>
    ''' Opens the connection, checks the Consultar permission and turns every row of the DAL reader
    ''' into a new BO bound to BDados, in reader order; no rows gives an empty list, never Nothing.
    ''' The filter arguments reach the DAL unchanged, including their defaults of 0 and an empty
    ''' string.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DsTipoLancamentoFluxoCaixa As String = "") As List(Of TipoLancamentoFluxoCaixaBO)

        Dim tipoLancamentoFluxoCaixaDAL As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL
        Dim drConsulta As System.Data.Common.DbDataReader = Nothing
        Dim ColecaoBO As New List(Of TipoLancamentoFluxoCaixaBO)

        Try

            ' Opened before the permission check because _acessoPermitido passes BDados to
            ' Contexto._obterUsuario.
            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConsulta = tipoLancamentoFluxoCaixaDAL._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DsTipoLancamentoFluxoCaixa)

            While drConsulta.Read

                Dim TipoLancamentoFluxoCaixa As New TipoLancamentoFluxoCaixaBO(BDados)

                With TipoLancamentoFluxoCaixa

                    ' Each nullable column falls back to a neutral value: a NULL No_CheckSum, for
                    ' instance, becomes NoCheckSum = 0 instead of failing when DBNull is assigned
                    ' to a numeric property.
                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drConsulta("Cd_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = drConsulta("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = 0
                    End If

                    If drConsulta("Ds_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .DsTipoLancamentoFluxoCaixa = drConsulta("Ds_TipoLancamentoFluxoCaixa")
                    Else
                        .DsTipoLancamentoFluxoCaixa = String.Empty
                    End If

                    If drConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ColecaoBO.Add(TipoLancamentoFluxoCaixa)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the permission
            ' check or a row conversion throws; the reader is then closed if it was ever assigned.
            BDados.FecharConexao()
            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return ColecaoBO

    End Function

    ''' <summary>
    ''' Loads at most one BO by user and type code, returning Nothing when the DAL reader has no
    ''' row. The guard rejects the call only when both codes are zero: (0, 5) or (3, 0) go on to the
    ''' DAL, while (0, 0) throws before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As TipoLancamentoFluxoCaixaBO

        If CdPessoaUsuaria = 0 And CdTipoLancamentoFluxoCaixa = 0 Then
            Throw New System.Exception("Erro na consulta da TipoLancamentoFluxoCaixa, não foi informado o código para pesquisa")
        End If

        Dim tipoLancamentoFluxoCaixaDAL As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()

        Dim drConsulta As System.Data.Common.DbDataReader
        Dim TipoLancamentoFluxoCaixa As TipoLancamentoFluxoCaixaBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConsulta = tipoLancamentoFluxoCaixaDAL._obter(BDados, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)

            ' Only the first row is read; any further rows the DAL returns are ignored.
            If drConsulta.Read Then

                TipoLancamentoFluxoCaixa = New TipoLancamentoFluxoCaixaBO(BDados)

                With TipoLancamentoFluxoCaixa

                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drConsulta("Cd_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = drConsulta("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = 0
                    End If

                    If drConsulta("Ds_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .DsTipoLancamentoFluxoCaixa = drConsulta("Ds_TipoLancamentoFluxoCaixa")
                    Else
                        .DsTipoLancamentoFluxoCaixa = String.Empty
                    End If

                    If drConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If


        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not drConsulta Is Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return TipoLancamentoFluxoCaixa

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without AbrirConexao or FecharConexao, so it runs on whatever
    ''' connection state BDados already has, such as one opened by another process layer sharing the
    ''' BancoDeDados through the Friend constructor. Only the reader is closed in Finally.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdContaGerencial As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdTipoLancamentoFluxoCaixa As Integer = 0, Optional ByVal DsTipoLancamentoFluxoCaixa As String = "") As List(Of TipoLancamentoFluxoCaixaBO)

        Dim tipoLancamentoFluxoCaixaDAL As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL
        Dim drConsulta As System.Data.Common.DbDataReader = Nothing
        Dim ColecaoBO As New List(Of TipoLancamentoFluxoCaixaBO)

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConsulta = tipoLancamentoFluxoCaixaDAL._consultar(BDados, CdContaGerencial, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa, DsTipoLancamentoFluxoCaixa)

            While drConsulta.Read

                Dim TipoLancamentoFluxoCaixa As New TipoLancamentoFluxoCaixaBO(BDados)

                With TipoLancamentoFluxoCaixa

                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drConsulta("Cd_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = drConsulta("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = 0
                    End If

                    If drConsulta("Ds_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .DsTipoLancamentoFluxoCaixa = drConsulta("Ds_TipoLancamentoFluxoCaixa")
                    Else
                        .DsTipoLancamentoFluxoCaixa = String.Empty
                    End If

                    If drConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                ColecaoBO.Add(TipoLancamentoFluxoCaixa)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If drConsulta IsNot Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return ColecaoBO

    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter: same both-zero guard and single-row mapping,
    ''' leaving the connection as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef CdTipoLancamentoFluxoCaixa As Integer) As TipoLancamentoFluxoCaixaBO

        If CdPessoaUsuaria = 0 And CdTipoLancamentoFluxoCaixa = 0 Then
            Throw New System.Exception("Erro na consulta da TipoLancamentoFluxoCaixa, não foi informado o código para pesquisa")
        End If

        Dim tipoLancamentoFluxoCaixaDAL As ITipoLancamentoFluxoCaixaDAL = FabricaDeDados.FabricarTipoLancamentoFluxoCaixaDAL()

        Dim drConsulta As System.Data.Common.DbDataReader
        Dim TipoLancamentoFluxoCaixa As TipoLancamentoFluxoCaixaBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drConsulta = tipoLancamentoFluxoCaixaDAL._obter(BDados, CdPessoaUsuaria, CdTipoLancamentoFluxoCaixa)

            If drConsulta.Read Then

                TipoLancamentoFluxoCaixa = New TipoLancamentoFluxoCaixaBO(BDados)

                With TipoLancamentoFluxoCaixa

                    If drConsulta("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = drConsulta("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drConsulta("Cd_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .CdTipoLancamentoFluxoCaixa = drConsulta("Cd_TipoLancamentoFluxoCaixa")
                    Else
                        .CdTipoLancamentoFluxoCaixa = 0
                    End If

                    If drConsulta("Ds_TipoLancamentoFluxoCaixa") IsNot DBNull.Value Then
                        .DsTipoLancamentoFluxoCaixa = drConsulta("Ds_TipoLancamentoFluxoCaixa")
                    Else
                        .DsTipoLancamentoFluxoCaixa = String.Empty
                    End If

                    If drConsulta("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = drConsulta("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If drConsulta("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = drConsulta("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If


        Catch ex As Exception
            Throw ex
        Finally
            If Not drConsulta Is Nothing Then
                drConsulta.Close()
            End If
        End Try

        Return TipoLancamentoFluxoCaixa

    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; untouched items are skipped without being
    ''' bound to BDados. A list with no updated item still opens the connection and completes an
    ''' empty scope.
    ''' </summary>
    Public Sub Salvar(ByRef TipoLancamentoFluxoCaixaBO As List(Of TipoLancamentoFluxoCaixaBO))
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection used for the permission check is closed before the scope is created,
            ' so the connection reopened below is opened while the new TransactionScope is
            ' ambient.
            BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any the caller may already have; if
            ' an item's _salvar throws, Complete is never reached and disposing the scope at End
            ' Using does not commit the work of any item.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoLancamentoFluxoCaixa In TipoLancamentoFluxoCaixaBO
                    If TipoLancamentoFluxoCaixa.FoiAtualizado = True Then
                        ' Each BO is pointed at this instance's BancoDeDados before saving, so it
                        ' writes through the connection opened inside the scope.
                        TipoLancamentoFluxoCaixa.DefinirBDados(Me.BDados)
                        TipoLancamentoFluxoCaixa._salvar()
                    End If
                Next
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after End Using has already disposed the scope, on both the committed and the
            ' uncompleted path.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version: saves the BO unconditionally, without consulting FoiAtualizado, inside
    ''' its own RequiresNew scope with the same close-and-reopen of the connection.
    ''' </summary>
    Public Sub Salvar(ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO)

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TipoLancamentoFluxoCaixaBO.DefinirBDados(BDados)
                TipoLancamentoFluxoCaixaBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the Alterar permission, not Incluir, and returns an empty BO bound to BDados; Finally
    ''' still runs after the Return, so the connection is already closed when the caller receives
    ''' the BO.
    ''' </summary>
    Public Function Novo() As TipoLancamentoFluxoCaixaBO

        Try

            BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New TipoLancamentoFluxoCaixaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Checks Incluir, binds the BO to BDados and returns the integer produced by its _incluir.
    ''' Unlike Salvar and Excluir, no TransactionScope is created here, so the insert runs under
    ''' whatever transaction is ambient at the call, if any.
    ''' </summary>
    Public Function Incluir(ByRef TipoLancamentoFluxoCaixa As TipoLancamentoFluxoCaixaBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TipoLancamentoFluxoCaixa.DefinirBDados(Me.BDados)
            Return TipoLancamentoFluxoCaixa._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as Incluir for updates: Alterar permission, binding to BDados, then the BO's own
    ''' _alterar, with no transaction scope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef TipoLancamentoFluxoCaixa As TipoLancamentoFluxoCaixaBO)

        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TipoLancamentoFluxoCaixa.DefinirBDados(Me.BDados)
            TipoLancamentoFluxoCaixa._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one RequiresNew scope; a
    ''' failure on any item leaves the scope uncompleted, so none of the deletions is committed.
    ''' </summary>
    Public Sub Excluir(ByRef TipoLancamentoFluxoCaixaBO As List(Of TipoLancamentoFluxoCaixaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each TipoLancamentoFluxoCaixa In TipoLancamentoFluxoCaixaBO
                    TipoLancamentoFluxoCaixa.DefinirBDados(BDados)
                    TipoLancamentoFluxoCaixa._excluir()
                Next
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub


    ''' <summary>
    ''' Single-item delete with the same permission check, connection close-and-reopen and
    ''' RequiresNew scope as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef TipoLancamentoFluxoCaixaBO As TipoLancamentoFluxoCaixaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                TipoLancamentoFluxoCaixaBO.DefinirBDados(BDados)
                TipoLancamentoFluxoCaixaBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission: each of the names Consultar, Incluir, Alterar,
    ''' Excluir and Imprimir yields True, and any other name, including a misspelled one, throws
    ''' ErroGenericoException rather than returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim acessoPermitido As Boolean = False
        ' Resolved before the Select, so a failure loading the user surfaces from every permission
        ' check whatever the operation name.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : acessoPermitido = True
            Case "Incluir" : acessoPermitido = True
            Case "Alterar" : acessoPermitido = True
            Case "Excluir" : acessoPermitido = True
            Case "Imprimir" : acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoPermitido
    End Function

#End Region

End Class
