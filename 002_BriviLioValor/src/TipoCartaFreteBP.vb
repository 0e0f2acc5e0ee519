' Business layer for freight-letter types that pairs one BancoDeDados with the calling user and
' coordinates permission checks, data-access calls and connection lifetime. Each public method
' opens the connection, asks _acessoPermitido for the operation name, then either reads rows
' through the DAL built by FabricaDeDados or hands a TipoCartaFreteBO its own write method, and
' closes the connection in Finally. Read methods turn every reader row into a TipoCartaFreteBO,
' replacing database NULLs with zero, False or an empty string. The Friend underscore variants run
' the same reads on a connection the caller has already opened. Salvar and Excluir also wrap their
' writes in a new TransactionScope so that all of a call's writes commit or roll back together.
Imports System.Transactions

''' <summary>
''' Every operation goes through the same _BDados instance, so opening or closing the connection in
''' one method affects any BO that was bound to it through DefinirBDados.
''' </summary>
Public Class TipoCartaFreteBP
    ''' <summary>
    ''' Database handle shared by this class and every TipoCartaFreteBO it creates or binds; set
    ''' once by a constructor and never replaced.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the calling user; _acessoPermitido passes it to Contexto._obterUsuario on every
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Handlers receive a single String argument, DsAndamento.
    ''' </summary>
    Public Delegate Sub AndamentoTipoCartaFreteEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoTipoCartaFrete As AndamentoTipoCartaFreteEventHandler

    ''' <summary>
    ''' Throws unconditionally, so callers must use the overload that names a ModuloSistema.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TipoCartaFreteBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a new BancoDeDados for that same module with an empty second
    ''' argument; a module value with no matching Case leaves _BDados as Nothing, and the first
    ''' AbrirConexao call would then fail with a null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.VALOR_DESKTOP
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_DESKTOP, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_NFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_NFE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_CTE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_CTE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_GNRE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_GNRE, "")

            Case Comum.Enumerador.ModuloSistema.DFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_BASE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_BASE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_BASE_FIREBIRD
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_BASE_FIREBIRD, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_MDFE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_MDFE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_NFCE
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_NFCE, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_SYNC
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_SYNC, "")

            Case Comum.Enumerador.ModuloSistema.VALOR_DESKTOP_FIREBIRD
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VALOR_DESKTOP_FIREBIRD, "")

        End Select
        ' The user is stored whichever module was chosen, so every permission check resolves the
        ' same user.
        Me._usuarioVO = UsuarioVO
    End Sub


    ''' <summary>
    ''' Reuses a BancoDeDados the caller already holds instead of creating a new one, so the Friend
    ''' underscore methods can run on that caller's open connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Returns the shared instance itself rather than a copy, so callers see and change the same
    ''' connection state.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Read-only access to the user given to the constructor; used only for permission checks in
    ''' this class.
    ''' </summary>
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Consulta os Tipos de Carta Frete
    ''' </summary>
    Public Function Consultar(Optional ByVal CdTipoCartaFrete As Integer = 0) As List(Of TipoCartaFreteBO)
        ' A new DAL is obtained from the factory on each call; no DAL instance is kept between
        ' calls.
        Dim TipoCartaFreteDAL As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Dim _TipoCartaFrete As New List(Of TipoCartaFreteBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The optional code is passed to the DAL unchanged, so how 0 filters the rows is
            ' decided by the DAL's query.
            Reader = TipoCartaFreteDAL._consultar(Me.BDados, CdTipoCartaFrete)
            ' Every row becomes one new BO bound to the same BDados; zero rows give an empty list,
            ' never Nothing.
            Do While Reader.Read
                Dim _TipoCartaFreteBO As New TipoCartaFreteBO(Me.BDados)
                With _TipoCartaFreteBO
                    ' Each column is checked for DBNull before conversion, because CInt, CBool and
                    ' CStr throw on DBNull; a row whose Ic_DigitarPeso is NULL yields
                    ' IcDigitarPeso = False.
                    If Reader("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                        .CdTipoCartaFrete = CInt(Reader("Cd_TipoCartaFrete"))
                    Else
                        .CdTipoCartaFrete = 0
                    End If
                    If Reader("Ic_DigitarAdiantamento") IsNot DBNull.Value Then
                        .IcDigitarAdiantamento = CBool(Reader("Ic_DigitarAdiantamento"))
                    Else
                        .IcDigitarAdiantamento = False
                    End If
                    If Reader("Ic_DigitarCustoMercadoria") IsNot DBNull.Value Then
                        .IcDigitarCustoMercadoria = CBool(Reader("Ic_DigitarCustoMercadoria"))
                    Else
                        .IcDigitarCustoMercadoria = False
                    End If
                    If Reader("Ic_DigitarDescontoQuebra") IsNot DBNull.Value Then
                        .IcDigitarDescontoQuebra = CBool(Reader("Ic_DigitarDescontoQuebra"))
                    Else
                        .IcDigitarDescontoQuebra = False
                    End If
                    If Reader("Ic_DigitarDescontos") IsNot DBNull.Value Then
                        .IcDigitarDescontos = CBool(Reader("Ic_DigitarDescontos"))
                    Else
                        .IcDigitarDescontos = False
                    End If
                    If Reader("Ic_DigitarPeso") IsNot DBNull.Value Then
                        .IcDigitarPeso = CBool(Reader("Ic_DigitarPeso"))
                    Else
                        .IcDigitarPeso = False
                    End If
                    If Reader("Ic_DigitarValorMercadoria") IsNot DBNull.Value Then
                        .IcDigitarValorMercadoria = CBool(Reader("Ic_DigitarValorMercadoria"))
                    Else
                        .IcDigitarValorMercadoria = False
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    ' A NULL name becomes String.Empty, so callers can read NmTipoCartaFrete
                    ' without a Nothing check.
                    If Reader("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                        .NmTipoCartaFrete = CStr(Reader("Nm_TipoCartaFrete"))
                    Else
                        .NmTipoCartaFrete = String.Empty
                    End If
                    ' A NULL checksum becomes 0, the same default as a NULL code.
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Rows are added in the order the reader returns them, so any ordering comes from
                ' the DAL query.
                _TipoCartaFrete.Add(_TipoCartaFreteBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on error, so the connection never stays open after this method;
            ' the reader is closed right after.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        ' Returned only when the Try block completes; on any error the exception propagates and no
        ' partial list is returned.
        Return _TipoCartaFrete
    End Function
    ''' <summary>
    ''' Obter o Tipo de Carta Frete
    ''' </summary>
    Public Function Obter(ByRef CdTipoCartaFrete As Integer) As TipoCartaFreteBO
        ' Code 0 is rejected before any database work, so Obter cannot return the unfiltered
        ' result that Consultar(0) can.
        If (CdTipoCartaFrete = 0) Then
            Throw New Exception("Erro na consulta da TipoCartaFrete, não foi informado o código para pesquisa")
        End If
        Dim TipoCartaFreteDAL As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim Reader As System.Data.Common.DbDataReader
        Dim _TipoCartaFrete As TipoCartaFreteBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Same permission rule as Consultar, but the DAL is asked for one code.
            Reader = TipoCartaFreteDAL._obter(Me.BDados, CdTipoCartaFrete)
            ' Only the first row is read; if the code has no row, _TipoCartaFrete stays Nothing
            ' and Nothing is returned.
            If Reader.Read Then
                Dim _TipoCartaFreteBO As New TipoCartaFreteBO(Me.BDados)
                With _TipoCartaFreteBO
                    If Reader("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                        .CdTipoCartaFrete = CInt(Reader("Cd_TipoCartaFrete"))
                    Else
                        .CdTipoCartaFrete = 0
                    End If
                    If Reader("Ic_DigitarAdiantamento") IsNot DBNull.Value Then
                        .IcDigitarAdiantamento = CBool(Reader("Ic_DigitarAdiantamento"))
                    Else
                        .IcDigitarAdiantamento = False
                    End If
                    If Reader("Ic_DigitarCustoMercadoria") IsNot DBNull.Value Then
                        .IcDigitarCustoMercadoria = CBool(Reader("Ic_DigitarCustoMercadoria"))
                    Else
                        .IcDigitarCustoMercadoria = False
                    End If
                    If Reader("Ic_DigitarDescontoQuebra") IsNot DBNull.Value Then
                        .IcDigitarDescontoQuebra = CBool(Reader("Ic_DigitarDescontoQuebra"))
                    Else
                        .IcDigitarDescontoQuebra = False
                    End If
                    If Reader("Ic_DigitarDescontos") IsNot DBNull.Value Then
                        .IcDigitarDescontos = CBool(Reader("Ic_DigitarDescontos"))
                    Else
                        .IcDigitarDescontos = False
                    End If
                    If Reader("Ic_DigitarPeso") IsNot DBNull.Value Then
                        .IcDigitarPeso = CBool(Reader("Ic_DigitarPeso"))
                    Else
                        .IcDigitarPeso = False
                    End If
                    If Reader("Ic_DigitarValorMercadoria") IsNot DBNull.Value Then
                        .IcDigitarValorMercadoria = CBool(Reader("Ic_DigitarValorMercadoria"))
                    Else
                        .IcDigitarValorMercadoria = False
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                        .NmTipoCartaFrete = CStr(Reader("Nm_TipoCartaFrete"))
                    Else
                        .NmTipoCartaFrete = String.Empty
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Reached only when a row exists; the column mapping matches Consultar, so both
                ' methods produce identical objects for the same row.
                _TipoCartaFrete = _TipoCartaFreteBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed here whether or not a row was found.
            Me.BDados.FecharConexao()
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return _TipoCartaFrete
    End Function

    ''' <summary>
    ''' Consultar com bera aberta e com reader aberto
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdTipoCartaFrete As Integer = 0) As List(Of TipoCartaFreteBO)
        ' Same mapping as Consultar, but it never opens or closes the connection, so the caller
        ' must already have BDados open.
        Dim TipoCartaFreteDAL As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim Reader As System.Data.Common.DbDataReader = Nothing
        Dim _TipoCartaFrete As New List(Of TipoCartaFreteBO)

        Try
            ' The permission check still runs, and it uses the caller's open connection to load
            ' the user.
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Every row found is mapped into the result list exactly as in Consultar.
            Reader = TipoCartaFreteDAL._consultar(Me.BDados, CdTipoCartaFrete)
            Do While Reader.Read
                Dim _TipoCartaFreteBO As New TipoCartaFreteBO(Me.BDados)
                With _TipoCartaFreteBO
                    If Reader("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                        .CdTipoCartaFrete = CInt(Reader("Cd_TipoCartaFrete"))
                    Else
                        .CdTipoCartaFrete = 0
                    End If
                    If Reader("Ic_DigitarAdiantamento") IsNot DBNull.Value Then
                        .IcDigitarAdiantamento = CBool(Reader("Ic_DigitarAdiantamento"))
                    Else
                        .IcDigitarAdiantamento = False
                    End If
                    If Reader("Ic_DigitarCustoMercadoria") IsNot DBNull.Value Then
                        .IcDigitarCustoMercadoria = CBool(Reader("Ic_DigitarCustoMercadoria"))
                    Else
                        .IcDigitarCustoMercadoria = False
                    End If
                    If Reader("Ic_DigitarDescontoQuebra") IsNot DBNull.Value Then
                        .IcDigitarDescontoQuebra = CBool(Reader("Ic_DigitarDescontoQuebra"))
                    Else
                        .IcDigitarDescontoQuebra = False
                    End If
                    If Reader("Ic_DigitarDescontos") IsNot DBNull.Value Then
                        .IcDigitarDescontos = CBool(Reader("Ic_DigitarDescontos"))
                    Else
                        .IcDigitarDescontos = False
                    End If
                    If Reader("Ic_DigitarPeso") IsNot DBNull.Value Then
                        .IcDigitarPeso = CBool(Reader("Ic_DigitarPeso"))
                    Else
                        .IcDigitarPeso = False
                    End If
                    If Reader("Ic_DigitarValorMercadoria") IsNot DBNull.Value Then
                        .IcDigitarValorMercadoria = CBool(Reader("Ic_DigitarValorMercadoria"))
                    Else
                        .IcDigitarValorMercadoria = False
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                        .NmTipoCartaFrete = CStr(Reader("Nm_TipoCartaFrete"))
                    Else
                        .NmTipoCartaFrete = String.Empty
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _TipoCartaFrete.Add(_TipoCartaFreteBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller's next steps.
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return _TipoCartaFrete
    End Function

    ''' <summary>
    ''' Obter Tipo de Carta Frete com conexão aberta
    ''' </summary>
    Friend Function _obter(ByRef CdTipoCartaFrete As Integer) As TipoCartaFreteBO
        ' The same zero-code guard as Obter, applied before the permission check.
        If (CdTipoCartaFrete = 0) Then
            Throw New Exception("Erro na consulta da TipoCartaFrete, não foi informado o código para pesquisa")
        End If
        Dim TipoCartaFreteDAL As ITipoCartaFreteDAL = FabricaDeDados.FabricarTipoCartaFreteDAL()
        Dim Reader As System.Data.Common.DbDataReader
        Dim _TipoCartaFrete As TipoCartaFreteBO = Nothing

        Try
            If (Me._acessoPermitido("Consultar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Needs an already-open BDados; like Obter, it returns Nothing when no row matches.
            Reader = TipoCartaFreteDAL._obter(Me.BDados, CdTipoCartaFrete)
            If Reader.Read Then
                Dim _TipoCartaFreteBO As New TipoCartaFreteBO(Me.BDados)
                With _TipoCartaFreteBO
                    If Reader("Cd_TipoCartaFrete") IsNot DBNull.Value Then
                        .CdTipoCartaFrete = CInt(Reader("Cd_TipoCartaFrete"))
                    Else
                        .CdTipoCartaFrete = 0
                    End If
                    If Reader("Ic_DigitarAdiantamento") IsNot DBNull.Value Then
                        .IcDigitarAdiantamento = CBool(Reader("Ic_DigitarAdiantamento"))
                    Else
                        .IcDigitarAdiantamento = False
                    End If
                    If Reader("Ic_DigitarCustoMercadoria") IsNot DBNull.Value Then
                        .IcDigitarCustoMercadoria = CBool(Reader("Ic_DigitarCustoMercadoria"))
                    Else
                        .IcDigitarCustoMercadoria = False
                    End If
                    If Reader("Ic_DigitarDescontoQuebra") IsNot DBNull.Value Then
                        .IcDigitarDescontoQuebra = CBool(Reader("Ic_DigitarDescontoQuebra"))
                    Else
                        .IcDigitarDescontoQuebra = False
                    End If
                    If Reader("Ic_DigitarDescontos") IsNot DBNull.Value Then
                        .IcDigitarDescontos = CBool(Reader("Ic_DigitarDescontos"))
                    Else
                        .IcDigitarDescontos = False
                    End If
                    If Reader("Ic_DigitarPeso") IsNot DBNull.Value Then
                        .IcDigitarPeso = CBool(Reader("Ic_DigitarPeso"))
                    Else
                        .IcDigitarPeso = False
                    End If
                    If Reader("Ic_DigitarValorMercadoria") IsNot DBNull.Value Then
                        .IcDigitarValorMercadoria = CBool(Reader("Ic_DigitarValorMercadoria"))
                    Else
                        .IcDigitarValorMercadoria = False
                    End If
                    If Reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If
                    If Reader("Nm_TipoCartaFrete") IsNot DBNull.Value Then
                        .NmTipoCartaFrete = CStr(Reader("Nm_TipoCartaFrete"))
                    Else
                        .NmTipoCartaFrete = String.Empty
                    End If
                    If Reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _TipoCartaFrete = _TipoCartaFreteBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing only the reader leaves the caller's connection open.
            If Reader IsNot Nothing Then Reader.Close()
        End Try
        Return _TipoCartaFrete
    End Function
    ''' <summary>
    ''' salva, garantindo transação
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaFreteBO As List(Of TipoCartaFreteBO))
        ' The permission check runs on a short connection of its own, outside any transaction.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope is created so that the connection opened inside the scope is
            ' enlisted in the new transaction.
            Me.BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has an
            ' ambient one, so these writes commit or roll back separately from it.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each TipoCartaFrete As TipoCartaFreteBO In TipoCartaFreteBO
                    ' Only flagged items are written; in a list of three where only the second has
                    ' FoiAtualizado = True, exactly one _salvar runs.
                    If TipoCartaFrete.FoiAtualizado Then
                        ' The item is bound to this class's open connection before saving, so its
                        ' write runs inside the scope's transaction.
                        TipoCartaFrete.DefinirBDados(Me.BDados)
                        ' If any item throws, Complete is skipped and disposing the scope rolls
                        ' back every save made so far in this call.
                        TipoCartaFrete._salvar()
                    End If
                Next
                '  se não gerou exception TEM que completar
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the Using block has disposed the scope, so the connection is closed after
            ' the commit or rollback.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' salva, garantindo transação
    ''' </summary>
    Public Sub Salvar(ByRef TipoCartaFreteBO As TipoCartaFreteBO)
        ' Single-item version of Salvar: the same permission check and transaction pattern, but
        ' FoiAtualizado is not checked, so _salvar always runs.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()
            ' Opening the connection inside the scope enlists it in the new transaction, as in the
            ' list overload.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                '  abre Conexão
                Me.BDados.AbrirConexao()
                TipoCartaFreteBO.DefinirBDados(Me.BDados)
                ' A failure here skips Complete, so the scope rolls back this save.
                TipoCartaFreteBO._salvar()
                '  se não gerou exception TEM que completar
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Retorna um Objeto Tipo de Carta Frete
    ''' </summary>
    Public Function Novo() As TipoCartaFreteBO
        ' Creating a new object needs the "Alterar" permission, not "Incluir".
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO is bound to the shared BDados; Finally closes the connection after the
            ' Return value has been computed but before control returns to the caller.
            Return New TipoCartaFreteBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui um Tipo de Carta Frete e retorna o código do Tipo de Carta Frete incluido
    ''' </summary>
    Public Function Incluir(ByRef TipoCartaFrete As TipoCartaFreteBO) As Integer
        ' Unlike Salvar, no TransactionScope is created, so the insert runs on the plain
        ' connection opened here.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Incluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            TipoCartaFrete.DefinirBDados(Me.BDados)
            ' Returns whatever code the BO's _incluir produces for the new record.
            Return TipoCartaFrete._incluir
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Alterar os dados de um Tipo de Carta Frete
    ''' </summary>
    Public Sub Alterar(ByRef TipoCartaFrete As TipoCartaFreteBO)
        ' No TransactionScope is used; the update runs on the connection opened just above.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Alterar") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            TipoCartaFrete.DefinirBDados(Me.BDados)
            ' The BO must have been bound to this BDados first, which the line above does.
            TipoCartaFrete._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Excluir um Tipo de Carta Frete garantindo transação
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaFreteBO As List(Of TipoCartaFreteBO), Optional ByVal IcSincronizando As Boolean = False)
        ' The permission check runs on its own connection, which is closed before the transaction
        ' starts, as in Salvar.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                '  abre Conexão
                Me.BDados.AbrirConexao()
                ' Unlike the list Salvar, every item is deleted regardless of FoiAtualizado.
                For Each TipoCartaFrete As TipoCartaFreteBO In TipoCartaFreteBO
                    TipoCartaFrete.DefinirBDados(Me.BDados)
                    ' A failure on any item skips Complete, so the scope rolls back every delete
                    ' already made in this call.
                    TipoCartaFrete._excluir()
                Next
                '  se não gerou exception TEM que completar
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Excluir um Tipo de Carta Frete garantindo transação
    ''' </summary>
    Public Sub Excluir(ByRef TipoCartaFreteBO As TipoCartaFreteBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Single-item delete with the same permission check and new transaction as the list
        ' overload.
        Try
            Me.BDados.AbrirConexao()
            If (Me._acessoPermitido("Excluir") = False) Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                '  abre Conexão
                Me.BDados.AbrirConexao()
                TipoCartaFreteBO.DefinirBDados(Me.BDados)
                ' If _excluir throws, Complete is not reached and the delete is rolled back when
                ' the scope is disposed.
                TipoCartaFreteBO._excluir()
                '  se não gerou exception TEM que completar
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Verificar se o usuário logado tem permissão a rotina
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' The result starts as False; every matching Case sets it to True and returns at once.
        _acessoPermitido = False
        ' Loads the user through the shared BDados, which is why each caller opens the connection
        ' before calling this function.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Operation names are compared exactly against the literal strings below.
        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
                Return _acessoPermitido
            Case "Incluir"
                _acessoPermitido = True
                Return _acessoPermitido
            Case "Alterar"
                _acessoPermitido = True
                Return _acessoPermitido
            Case "Excluir"
                _acessoPermitido = True
                Return _acessoPermitido
            ' This case matches only the exact text "Impremir".
            Case "Impremir"
                _acessoPermitido = True
                Return _acessoPermitido
            ' Any name that is not listed, including a different spelling, throws instead of
            ' returning False, so callers never see a False result for an unknown name.
            Case Else
                ' The message includes the requested name, so the exception shows which operation
                ' string failed to match.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
    End Function
End Class
