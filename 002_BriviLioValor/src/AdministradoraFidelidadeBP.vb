' Manages AdministradoraFidelidadeBO records through one BancoDeDados and one user. Reads go
' through an IAdministradoraFidelidadeDAL from FabricaDeDados, while writes go through each BO's
' own _incluir, _alterar, _salvar and _excluir. Each public operation opens BDados, runs
' _acessoPermitido, and closes BDados in a Finally. Batch saves and deletes then reopen the
' connection inside a new TransactionScope so their writes share one transaction. Reads map the
' columns Cd_AdministradoraFidelidade, Ic_Sincronizado and No_CheckSum, turning DBNull into 0 or
' False. The Friend _consultar and _obter variants never open or close the connection, so a caller
' that already manages BDados can use them.
Option Explicit On
Option Strict On

Imports System
Imports BriviLio.Valor.DAL


Public Class AdministradoraFidelidadeBP


    ''' <summary>
    ''' Shared by every operation and handed to each BO through its constructor or DefinirBDados, so
    ''' the BO and this class work on the same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Passed with BDados to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Dim _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoAdministradoraFidelidade(DsAndamento As String)


    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or with an
    ''' existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe AdministradoraFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a BancoDeDados for the given module, passing an empty string as the second argument.
    ''' A module value not listed in the Select leaves _BDados unassigned, because there is no Case
    ''' Else.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.FARMACIA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FARMACIA, "")

            Case Comum.Enumerador.ModuloSistema.FISCAL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FISCAL, "")

            Case Comum.Enumerador.ModuloSistema.FRENTE_CAIXA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FRENTE_CAIXA, "")

            Case Comum.Enumerador.ModuloSistema.PDV
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.PDV, "")

            Case Comum.Enumerador.ModuloSistema.RESTAURANTE
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.RESTAURANTE, "")

            Case Comum.Enumerador.ModuloSistema.FOLHA_PAGAMENTO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FOLHA_PAGAMENTO, "")

            Case Comum.Enumerador.ModuloSistema.ASSINATURA_DIGITAL
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ASSINATURA_DIGITAL, "")

            Case Comum.Enumerador.ModuloSistema.ADMINISTRADOR_SISTEMA
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ADMINISTRADOR_SISTEMA, "")

            Case Comum.Enumerador.ModuloSistema.SEGMENTO_PET
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.SEGMENTO_PET, "")

            Case Comum.Enumerador.ModuloSistema.INDICADORES
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.INDICADORES, "")

            Case Comum.Enumerador.ModuloSistema.ATACADO
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ATACADO, "")

        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating one, so this instance
    ''' shares that caller's connection and its open or closed state.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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
    ''' Opens the connection, checks "Consultar", and turns every row from the DAL into a BO bound
    ''' to BDados. The argument is passed to the DAL unchanged, and the list is empty when no row
    ''' comes back. The Finally closes both the connection and the reader whether the loop finishes
    ''' or throws.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAdministradoraFidelidade As Integer = 0) As List(Of AdministradoraFidelidadeBO)

        Dim _IAdministradoraFidelidadeDAL As IAdministradoraFidelidadeDAL
        _IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()

        Dim _reader As Common.DbDataReader = Nothing
        Dim _AdministradoraFidelidade As AdministradoraFidelidadeBO = Nothing
        Dim lstAdministradoraFidelidade As New List(Of AdministradoraFidelidadeBO)

        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _IAdministradoraFidelidadeDAL._consultar(BDados, CdAdministradoraFidelidade)
            While _reader.Read()
                ' A new BO per row, so the list never holds the same instance twice.
                _AdministradoraFidelidade = New AdministradoraFidelidadeBO(BDados)

                With _AdministradoraFidelidade
                    ' A NULL column becomes a default instead of failing the CType. For example, a
                    ' row with Cd 7, Ic_Sincronizado NULL and No_CheckSum NULL yields a BO with 7,
                    ' False and 0.
                    If _reader("Cd_AdministradoraFidelidade") IsNot System.DBNull.Value Then
                        .CdAdministradoraFidelidade = CType(_reader("Cd_AdministradoraFidelidade"), Integer)
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If

                    If _reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(_reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(_reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                lstAdministradoraFidelidade.Add(_AdministradoraFidelidade)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

        Return lstAdministradoraFidelidade

    End Function


    ''' <summary>
    ''' Rejects code 0 before touching the database. Only the first row the DAL returns is mapped.
    ''' When no row matches, the result is Nothing rather than an exception, so callers must test
    ''' for it.
    ''' </summary>
    Public Function Obter(ByRef CdAdministradoraFidelidade As Integer) As AdministradoraFidelidadeBO

        If (CdAdministradoraFidelidade = 0) Then
            Throw New Exception("Erro na consulta da AdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _IAdministradoraFidelidadeDAL As IAdministradoraFidelidadeDAL
        _IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()

        Dim _reader As Common.DbDataReader
        Dim _AdministradoraFidelidade As AdministradoraFidelidadeBO = Nothing

        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _IAdministradoraFidelidadeDAL._obter(BDados, CdAdministradoraFidelidade)
            ' If instead of While: any extra rows are ignored.
            If _reader.Read() Then
                _AdministradoraFidelidade = New AdministradoraFidelidadeBO(BDados)

                With _AdministradoraFidelidade
                    If _reader("Cd_AdministradoraFidelidade") IsNot System.DBNull.Value Then
                        .CdAdministradoraFidelidade = CType(_reader("Cd_AdministradoraFidelidade"), Integer)
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If

                    If _reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(_reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(_reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

        Return _AdministradoraFidelidade

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but the connection is neither opened nor closed here. The caller
    ''' must have BDados open, for example inside its own transaction, and the connection is left as
    ''' it was. Only the reader is closed.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAdministradoraFidelidade As Integer = 0) As List(Of AdministradoraFidelidadeBO)

        Dim _IAdministradoraFidelidadeDAL As IAdministradoraFidelidadeDAL
        _IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()

        Dim _reader As Common.DbDataReader = Nothing
        Dim _AdministradoraFidelidade As AdministradoraFidelidadeBO = Nothing
        Dim lstAdministradoraFidelidade As New List(Of AdministradoraFidelidadeBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _IAdministradoraFidelidadeDAL._consultar(BDados, CdAdministradoraFidelidade)
            While _reader.Read()
                _AdministradoraFidelidade = New AdministradoraFidelidadeBO(BDados)

                With _AdministradoraFidelidade
                    If _reader("Cd_AdministradoraFidelidade") IsNot System.DBNull.Value Then
                        .CdAdministradoraFidelidade = CType(_reader("Cd_AdministradoraFidelidade"), Integer)
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If

                    If _reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(_reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(_reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                lstAdministradoraFidelidade.Add(_AdministradoraFidelidade)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

        Return lstAdministradoraFidelidade

    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter. It rejects code 0 the same way, returns Nothing
    ''' when no row matches, and leaves BDados open or closed as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdAdministradoraFidelidade As Integer) As AdministradoraFidelidadeBO

        If (CdAdministradoraFidelidade = 0) Then
            Throw New Exception("Erro na consulta da AdministradoraFidelidade, não foi informado o código para pesquisa")
        End If

        Dim _IAdministradoraFidelidadeDAL As IAdministradoraFidelidadeDAL
        _IAdministradoraFidelidadeDAL = FabricaDeDados.FabricarAdministradoraFidelidadeDAL()

        Dim _reader As Common.DbDataReader
        Dim _AdministradoraFidelidade As AdministradoraFidelidadeBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _reader = _IAdministradoraFidelidadeDAL._obter(BDados, CdAdministradoraFidelidade)
            If _reader.Read() Then
                _AdministradoraFidelidade = New AdministradoraFidelidadeBO(BDados)

                With _AdministradoraFidelidade
                    If _reader("Cd_AdministradoraFidelidade") IsNot System.DBNull.Value Then
                        .CdAdministradoraFidelidade = CType(_reader("Cd_AdministradoraFidelidade"), Integer)
                    Else
                        .CdAdministradoraFidelidade = 0
                    End If

                    If _reader("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(_reader("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _reader("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(_reader("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _reader IsNot Nothing Then
                _reader.Close()
            End If
        End Try

        Return _AdministradoraFidelidade

    End Function

    ''' <summary>
    ''' Checks "Alterar" on a short-lived connection, then closes it before starting a RequiresNew
    ''' TransactionScope. Reopening inside the scope makes the working connection belong to the
    ''' scope's new ambient transaction rather than to any outer one.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraFidelidadeBO As List(Of AdministradoraFidelidadeBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Only items whose FoiAtualizado is True are written; the rest of the list is
                ' skipped untouched. An empty list completes an empty transaction.
                For Each AdministradoraFidelidade As AdministradoraFidelidadeBO In AdministradoraFidelidadeBO
                    If AdministradoraFidelidade.FoiAtualizado Then

                        ' Each item may still carry the BancoDeDados it was read with. Rebinding
                        ' it makes _salvar run on the connection opened inside this scope.
                        AdministradoraFidelidade.DefinirBDados(BDados)
                        AdministradoraFidelidade._salvar()
                    End If
                Next
                ' Reached only after every item is saved. If any _salvar throws, the scope is
                ' disposed without Complete and the transaction is not committed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item version of the batch Salvar with the same check-close-reopen sequence. The item
    ''' is saved regardless of FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdministradoraFidelidadeBO.DefinirBDados(BDados)
                AdministradoraFidelidadeBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub


    ''' <summary>
    ''' Requires "Incluir" and returns an unsaved BO bound to BDados. The Finally still closes the
    ''' connection after the Return, so the BO leaves with BDados closed.
    ''' </summary>
    Public Function Novo() As AdministradoraFidelidadeBO
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New AdministradoraFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function


    ''' <summary>
    ''' Requires "Incluir", rebinds the BO to BDados and returns the Int32 produced by its _incluir.
    ''' No TransactionScope is created here, so the insert runs on the plain connection, and the
    ''' Finally closes it afterward.
    ''' </summary>
    Public Function Incluir(ByRef AdministradoraFidelidade As AdministradoraFidelidadeBO) As Int32
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            AdministradoraFidelidade.DefinirBDados(BDados)
            Return AdministradoraFidelidade._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Requires "Alterar" and runs the BO's _alterar on this connection without a TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef AdministradoraFidelidade As AdministradoraFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New BriviLio.Valor.ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            AdministradoraFidelidade.DefinirBDados(BDados)
            AdministradoraFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the batch Salvar, but deletes every item in the list; there is
    ''' no FoiAtualizado filter. Complete is only reached when all deletions succeed, so a failure
    ''' partway leaves the scope uncompleted.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraFidelidadeBO As List(Of AdministradoraFidelidadeBO), Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each AdministradoraFidelidade As AdministradoraFidelidadeBO In AdministradoraFidelidadeBO
                    AdministradoraFidelidade.DefinirBDados(BDados)
                    AdministradoraFidelidade._excluir()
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
    ''' Single-item deletion inside its own RequiresNew TransactionScope, after the "Excluir" check
    ''' on a separate short-lived connection.
    ''' </summary>
    Public Sub Excluir(ByRef AdministradoraFidelidadeBO As AdministradoraFidelidadeBO, Optional IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                AdministradoraFidelidadeBO.DefinirBDados(BDados)
                AdministradoraFidelidadeBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Looks the user up through Contexto with this instance's user and BDados. The public callers
    ''' open BDados before calling this, while the Friend readers rely on the caller's connection.
    ''' Each of the five names "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir" yields
    ''' True. Any other string throws, so a misspelled operation name fails loudly instead of
    ''' returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim pAcessoPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                pAcessoPermitido = True
            Case "Incluir"
                pAcessoPermitido = True
            Case "Alterar"
                pAcessoPermitido = True
            Case "Excluir"
                pAcessoPermitido = True
            Case "Imprimir"
                pAcessoPermitido = True
            Case Else
                ' The operation name is joined to the support hint before formatting, so the
                ' message reads, for example, "...modulo  : Apagar procure o suporte técnico".
                Throw New BriviLio.Valor.ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return pAcessoPermitido

    End Function



End Class
