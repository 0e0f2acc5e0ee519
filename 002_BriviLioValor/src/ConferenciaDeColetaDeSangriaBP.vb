' Gives the rest of the program permission-checked reads and writes of
' ConferenciaDeColetaDeSangriaBO records, all through one BancoDeDados instance and one UsuarioVO
' held for the object's lifetime. Reads get a data reader from the DAL made by FabricaDeDados and
' copy each row into a new BO, turning DBNull into 0, String.Empty, Date.MinValue or False. Writes
' hand each BO this instance's BancoDeDados and then call the BO's own _salvar, _incluir, _alterar
' or _excluir, inside a new TransactionScope for Salvar and Excluir. Public methods open and close
' the connection themselves, while the Friend _consultar and _obter expect the caller to have it
' open already.
Imports BriviLio.Valor.Comum

Public Class ConferenciaDeColetaDeSangriaBP
    ''' <summary>
    ''' Connection wrapper shared by every method here and handed to every BO this class creates or
    ''' saves, so they all work on the same object.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so no instance can exist without a module being chosen.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConferenciaDeColetaDeSangriaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a new BancoDeDados built from that module and an empty second
    ''' argument. For a module not listed the Select matches nothing and _BDados stays Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Posto
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Posto, "")
            Case Enumerador.ModuloSistema.LivrariaMarket
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LivrariaMarket, "")
            Case Enumerador.ModuloSistema.LivrariaMarketCierv
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.LivrariaMarketCierv, "")
            Case Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Enumerador.ModuloSistema.Ecommerce
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Ecommerce, "")
            Case Enumerador.ModuloSistema.BrutoReparacao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.BrutoReparacao, "")
            Case Enumerador.ModuloSistema.MercadoPago
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.MercadoPago, "")
            Case Enumerador.ModuloSistema.Spaco
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Spaco, "")
            Case Enumerador.ModuloSistema.Marina
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Marina, "")
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Servico
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Servico, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that already exists instead of building one, so opening and closing it
    ''' here affects the caller's object too; _sangriaBP builds SangriaBP the same way.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Both filters go to the DAL unchanged, and their default of 0 is passed through as it is.
    ''' Returns one BO per row read, or an empty list when the reader has no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                              Optional NoColetaDeSangria As Integer = 0) As List(Of ConferenciaDeColetaDeSangriaBO)

        Dim _ConferenciaDeColetaDeSangriaDAL As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL
        Dim _dr As System.Data.Common.DbDataReader = Nothing
        Dim _ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO
        Dim _ListaConferenciaDeColetaDeSangriaBO As New List(Of ConferenciaDeColetaDeSangriaBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto._obterUsuario with this same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ConferenciaDeColetaDeSangriaDAL._consultar(Me.BDados(), _
                                              CdPessoaUsuaria, _
                                              NoColetaDeSangria)

            While _dr.Read()
                ' Each row gets its own BO bound to this BDados, so BOs returned here can later be
                ' saved without calling DefinirBDados again.
                _ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(Me.BDados())

                With _ConferenciaDeColetaDeSangriaBO

                    ' Every column follows the same rule: DBNull maps to the type's default, so a
                    ' stored 0 and a NULL both read back as 0 and cannot be told apart afterwards.
                    If _dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dr.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CType(_dr.Item("Ds_Observacao"), String)
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If _dr.Item("Dt_ConferenciaDeColetaDeSangria") IsNot DBNull.Value Then
                        .DtConferenciaDeColetaDeSangria = CType(_dr.Item("Dt_ConferenciaDeColetaDeSangria"), Date)
                    Else
                        ' Date.MinValue stands for a NULL date, so callers test against it rather
                        ' than against Nothing.
                        .DtConferenciaDeColetaDeSangria = Date.MinValue
                    End If

                    If _dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr.Item("No_ColetaDeSangria") IsNot DBNull.Value Then
                        .NoColetaDeSangria = CType(_dr.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If

                    If _dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(_dr.Item("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If _dr.Item("Dt_ColetaSangria") IsNot DBNull.Value Then
                        .DtColetaSangria = CType(_dr.Item("Dt_ColetaSangria"), Date)
                    Else
                        .DtColetaSangria = Date.MinValue
                    End If

                    If _dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ListaConferenciaDeColetaDeSangriaBO.Add(_ConferenciaDeColetaDeSangriaBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on every failure, including a failed permission check. In that
            ' case _dr is still Nothing, which is why it is checked before Close.
            Me.BDados.FecharConexao()

            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

        Return _ListaConferenciaDeColetaDeSangriaBO

    End Function

    ''' <summary>
    ''' The guard stops only the case where both keys are 0. For example (5, 0) or (0, 7) go on to
    ''' the DAL, but (0, 0) throws. Only the first row read is mapped, and Nothing is returned when
    ''' the reader has no rows.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As ConferenciaDeColetaDeSangriaBO

        If CdPessoaUsuaria = 0 And NoColetaDeSangria = 0 Then
            Throw New Exception("Erro na consulta da ConferenciaDeColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim _ConferenciaDeColetaDeSangriaDAL As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL
        ' A VB local reference starts as Nothing even without an initializer, so the IsNot Nothing
        ' test in Finally holds when the exception comes before _obter returns.
        Dim _dr As System.Data.Common.DbDataReader
        Dim _ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO = Nothing

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ConferenciaDeColetaDeSangriaDAL._obter(Me.BDados(), CdPessoaUsuaria, NoColetaDeSangria)

            If _dr.Read() Then
                _ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(Me.BDados())

                With _ConferenciaDeColetaDeSangriaBO

                    If _dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dr.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CType(_dr.Item("Ds_Observacao"), String)
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If _dr.Item("Dt_ConferenciaDeColetaDeSangria") IsNot DBNull.Value Then
                        .DtConferenciaDeColetaDeSangria = CType(_dr.Item("Dt_ConferenciaDeColetaDeSangria"), Date)
                    Else
                        .DtConferenciaDeColetaDeSangria = Date.MinValue
                    End If

                    If _dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr.Item("No_ColetaDeSangria") IsNot DBNull.Value Then
                        .NoColetaDeSangria = CType(_dr.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If

                    If _dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(_dr.Item("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If _dr.Item("Dt_ColetaSangria") IsNot DBNull.Value Then
                        .DtColetaSangria = CType(_dr.Item("Dt_ColetaSangria"), Date)
                    Else
                        .DtColetaSangria = Date.MinValue
                    End If

                    If _dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed whether a row was found or not, so the returned BO holds
            ' BDados in its closed state.
            Me.BDados.FecharConexao()
            If _dr IsNot Nothing Then
                _dr.Close()
            End If

        End Try

        Return _ConferenciaDeColetaDeSangriaBO

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. A caller that
    ''' shares this BDados, such as another BP class, must already have it open, and it stays open
    ''' afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, _
                               Optional NoColetaDeSangria As Integer = 0) As List(Of ConferenciaDeColetaDeSangriaBO)

        Dim _ConferenciaDeColetaDeSangriaDAL As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL
        Dim _dr As System.Data.Common.DbDataReader = Nothing
        Dim _ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO
        Dim _ListaConferenciaDeColetaDeSangriaBO As New List(Of ConferenciaDeColetaDeSangriaBO)

        Try

            ' The permission check still runs here, so an internal caller needs the "Consultar"
            ' flag just as a public one does.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ConferenciaDeColetaDeSangriaDAL._consultar(Me.BDados(), _
                                              CdPessoaUsuaria, _
                                              NoColetaDeSangria)

            While _dr.Read()
                _ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(Me.BDados())

                With _ConferenciaDeColetaDeSangriaBO

                    If _dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dr.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CType(_dr.Item("Ds_Observacao"), String)
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If _dr.Item("Dt_ConferenciaDeColetaDeSangria") IsNot DBNull.Value Then
                        .DtConferenciaDeColetaDeSangria = CType(_dr.Item("Dt_ConferenciaDeColetaDeSangria"), Date)
                    Else
                        .DtConferenciaDeColetaDeSangria = Date.MinValue
                    End If

                    If _dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr.Item("No_ColetaDeSangria") IsNot DBNull.Value Then
                        .NoColetaDeSangria = CType(_dr.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If

                    If _dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(_dr.Item("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If _dr.Item("Dt_ColetaSangria") IsNot DBNull.Value Then
                        .DtColetaSangria = CType(_dr.Item("Dt_ColetaSangria"), Date)
                    Else
                        .DtColetaSangria = Date.MinValue
                    End If

                    If _dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _ListaConferenciaDeColetaDeSangriaBO.Add(_ConferenciaDeColetaDeSangriaBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, which leaves the connection's state to the caller.
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

        Return _ListaConferenciaDeColetaDeSangriaBO

    End Function

    ''' <summary>
    ''' Counterpart of Obter without connection handling. It keeps the same rejection of (0, 0) and
    ''' returns Nothing when there is no row.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef NoColetaDeSangria As Integer) As ConferenciaDeColetaDeSangriaBO

        If CdPessoaUsuaria = 0 And NoColetaDeSangria = 0 Then
            Throw New Exception("Erro na consulta da ConferenciaDeColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim _ConferenciaDeColetaDeSangriaDAL As IConferenciaDeColetaDeSangriaDAL = FabricaDeDados.FabricarConferenciaDeColetaDeSangriaDAL
        Dim _dr As System.Data.Common.DbDataReader
        Dim _ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dr = _ConferenciaDeColetaDeSangriaDAL._obter(Me.BDados(), CdPessoaUsuaria, NoColetaDeSangria)

            If _dr.Read() Then
                _ConferenciaDeColetaDeSangriaBO = New ConferenciaDeColetaDeSangriaBO(Me.BDados())

                With _ConferenciaDeColetaDeSangriaBO

                    If _dr.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dr.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If _dr.Item("Ds_Observacao") IsNot DBNull.Value Then
                        .DsObservacao = CType(_dr.Item("Ds_Observacao"), String)
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If _dr.Item("Dt_ConferenciaDeColetaDeSangria") IsNot DBNull.Value Then
                        .DtConferenciaDeColetaDeSangria = CType(_dr.Item("Dt_ConferenciaDeColetaDeSangria"), Date)
                    Else
                        .DtConferenciaDeColetaDeSangria = Date.MinValue
                    End If

                    If _dr.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dr.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If _dr.Item("No_ColetaDeSangria") IsNot DBNull.Value Then
                        .NoColetaDeSangria = CType(_dr.Item("No_ColetaDeSangria"), Integer)
                    Else
                        .NoColetaDeSangria = 0
                    End If

                    If _dr.Item("No_LanCcBancaria") IsNot DBNull.Value Then
                        .NoLanCcBancaria = CType(_dr.Item("No_LanCcBancaria"), Integer)
                    Else
                        .NoLanCcBancaria = 0
                    End If

                    If _dr.Item("Dt_ColetaSangria") IsNot DBNull.Value Then
                        .DtColetaSangria = CType(_dr.Item("Dt_ColetaSangria"), Date)
                    Else
                        .DtColetaSangria = Date.MinValue
                    End If

                    If _dr.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dr.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _dr IsNot Nothing Then
                _dr.Close()
            End If
        End Try

        Return _ConferenciaDeColetaDeSangriaBO

    End Function

    ''' <summary>
    ''' The permission check opens the connection and then closes it, so that the connection is
    ''' reopened inside the new TransactionScope. RequiresNew starts a fresh transaction even when
    ''' the caller already has an ambient one.
    ''' </summary>
    Public Sub Salvar(ByRef ConferenciaDeColetaDeSangriaBO As List(Of ConferenciaDeColetaDeSangriaBO))
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each _ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO In ConferenciaDeColetaDeSangriaBO
                    ' Only BOs whose FoiAtualizado is True are written, so a list of unchanged
                    ' items still commits an empty scope.
                    If _ConferenciaDeColetaDeSangriaBO.FoiAtualizado Then
                        ' Each BO is pointed at this instance's BancoDeDados before _salvar, so
                        ' every save in the loop uses the connection opened inside the scope.
                        _ConferenciaDeColetaDeSangriaBO.DefinirBDados(Me.BDados)
                        _ConferenciaDeColetaDeSangriaBO._salvar()
                    End If
                Next

                ' Complete is reached only when every _salvar returned. Any exception skips it,
                ' and disposing the uncompleted scope at End Using rolls back the saves already
                ' made in the loop.
                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the BO without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ConferenciaDeColetaDeSangriaBO.DefinirBDados(Me.BDados)
                ConferenciaDeColetaDeSangriaBO._salvar()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Needs the "Incluir" flag and returns a BO bound to BDados without writing anything. The
    ''' Finally block still closes the connection after the Return value has been built.
    ''' </summary>
    Public Function Novo() As ConferenciaDeColetaDeSangriaBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New ConferenciaDeColetaDeSangriaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so _incluir works on whatever transaction is ambient at the
    ''' call. The integer returned is whatever the BO's _incluir returns.
    ''' </summary>
    Public Function Incluir(ByRef ConferenciaDeColetaDeSangria As ConferenciaDeColetaDeSangriaBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ConferenciaDeColetaDeSangria.DefinirBDados(Me.BDados)
            Return ConferenciaDeColetaDeSangria._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Like Incluir, it has no scope of its own and relies on the BO's _alterar to write the
    ''' change.
    ''' </summary>
    Public Sub Alterar(ByRef ConferenciaDeColetaDeSangria As ConferenciaDeColetaDeSangriaBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ConferenciaDeColetaDeSangria.DefinirBDados(Me.BDados)
            ConferenciaDeColetaDeSangria._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every BO in the list is deleted, with no FoiAtualizado filter, all inside one new scope. If
    ''' any _excluir throws, the deletes already done in the loop are rolled back when the scope is
    ''' disposed uncompleted.
    ''' </summary>
    Public Sub Excluir(ByRef ConferenciaDeColetaDeSangriaBO As List(Of ConferenciaDeColetaDeSangriaBO), _
                       Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each _ConferenciaDeColetaDeSangria As ConferenciaDeColetaDeSangriaBO In ConferenciaDeColetaDeSangriaBO
                    _ConferenciaDeColetaDeSangria.DefinirBDados(Me.BDados)
                    _ConferenciaDeColetaDeSangria._excluir()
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
    ''' Single-item form of the list overload, with the same sequence: check permission, close, open
    ''' inside the scope, delete, then Complete.
    ''' </summary>
    Public Sub Excluir(ByRef ConferenciaDeColetaDeSangriaBO As ConferenciaDeColetaDeSangriaBO, _
                       Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ConferenciaDeColetaDeSangriaBO.DefinirBDados(Me.BDados)
                ConferenciaDeColetaDeSangriaBO._excluir()

                scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            Me.BDados.FecharConexao()
        End Try
    End Sub

    Public Event AndamentoConferenciaDeColetaDeSangria(DsAndamento As String)

    ''' <summary>
    ''' Builds a new SangriaBP on every call, sharing this BDados and user, so a connection opened
    ''' here is the one SangriaBP works on.
    ''' </summary>
    Public Function _sangriaBP() As SangriaBP
        Return New SangriaBP(Me.BDados, Me.usuarioVO)
    End Function

    ''' <summary>
    ''' Maps an operation name to one of the user's flags, and only the string "1" grants access.
    ''' For example, FlMConferenciaDeColetaDeSangriaC = "1" allows Consultar, while "0" or any other
    ''' value denies it and the caller throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim res As Boolean = False

        ' The user is loaded again on every check, through BDados, so the connection has to be
        ' open before this runs.
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                res = _UsuarioBO.FlMConferenciaDeColetaDeSangriaC = "1"
            Case "Incluir"
                res = _UsuarioBO.FlMConferenciaDeColetaDeSangriaI = "1"
            Case "Alterar"
                res = _UsuarioBO.FlMConferenciaDeColetaDeSangriaA = "1"
            Case "Excluir"
                res = _UsuarioBO.FlMConferenciaDeColetaDeSangriaE = "1"
            Case "Imprimir"
                ' "Imprimir" is granted without looking at any flag.
                res = True
            Case Else
                ' Any name outside the five cases throws instead of returning False, so a
                ' misspelled operation name in a caller surfaces as an exception.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return res
    End Function

    ''' <summary>
    ''' Opens the shared connection and delegates to SangriaBP's Friend method, which therefore
    ''' finds it open. This method performs no _acessoPermitido check of its own.
    ''' </summary>
    Public Function ConsultarConferenciaDeColetaDeSangria(CdPessoaUsuaria As Integer,
                                                          NoColetaDeSangria As Integer) As List(Of SangriaBO)

        Try
            Me.BDados.AbrirConexao()
            ' Return inside Try still lets Finally close the connection, but only after the list
            ' has been fully built.
            Return Me._sangriaBP._consultarConferenciaDeColetaDeSangria(CdPessoaUsuaria, NoColetaDeSangria)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
End Class
