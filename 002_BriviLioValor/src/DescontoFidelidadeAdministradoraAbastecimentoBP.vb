''' <summary>
''' Reads and writes fidelity-discount-per-abastecimento records: reads go through the DAL from
''' FabricaDeDados and turn each row into a DescontoFidelidadeAdministradoraAbastecimentoBO, while
''' writes are handed to the BO's own _salvar, _incluir, _alterar and _excluir. Each public
''' operation opens BDados, runs _acessoPermitido with an operation name, and closes BDados in
''' Finally. Both Salvar overloads and both Excluir overloads reopen the connection inside a
''' RequiresNew TransactionScope, so a batch commits or rolls back as one. The Friend _consultar and
''' _obter map rows the same way but never open or close the connection, so they run on one the
''' caller already holds, such as a BancoDeDados shared through the Friend constructor. The only
''' state is the BancoDeDados and the UsuarioVO fixed at construction.
''' </summary>
Public Class DescontoFidelidadeAdministradoraAbastecimentoBP
    ''' <summary>
    ''' Connection wrapper used by every query, every permission check and every BO this class
    ''' creates or saves; set only by the constructors.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Current user, passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe DescontoFidelidadeAdministradoraAbastecimentoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a fresh BancoDeDados for the given module, with an empty string as the second
    ''' argument in every case. Only the ten modules listed get one; any other module value leaves
    ''' _BDados Nothing, and every later call that touches BDados then fails.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Administrativo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Administrativo, "")
            Case Comum.Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Fiscal, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.Transportes
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Transportes, "")
            Case Comum.Enumerador.ModuloSistema.ValorWS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWS, "")
            Case Comum.Enumerador.ModuloSistema.GestaoDePessoas
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoDePessoas, "")
            Case Comum.Enumerador.ModuloSistema.Seguro
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Seguro, "")
            Case Comum.Enumerador.ModuloSistema.CIOT
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CIOT, "")
            Case Comum.Enumerador.ModuloSistema.EDI
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EDI, "")
            Case Comum.Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Compras, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so the Friend _consultar and
    ''' _obter can run on a connection that the caller has already opened and will close itself.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Exposes the same BancoDeDados instance that this class hands to each BO it creates, so
    ''' caller and BOs share one connection object.
    ''' </summary>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoDescontoFidelidadeAdministradoraAbastecimento(ByVal DsAndamento As String)


#Region "CRUD"

#Region "CONSULTAR"
    ''' <summary>
    ''' Each filter defaults to Nothing, which for Integer is 0, and is passed to the DAL unchanged;
    ''' what a 0 filter means is up to the DAL. Returns an empty list, never Nothing, when no row
    ''' matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAbastecimento As Integer = Nothing, Optional ByVal CdDescontoFidelidadeAdministradora As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDAL As IDescontoFidelidadeAdministradoraAbastecimentoDAL =
            FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDT As Common.DbDataReader = Nothing
        Dim _Retorno As New List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)

        Try
            ' The connection is opened before the permission check, which hands this same BDados
            ' to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DescontoFidelidadeAdministradoraAbastecimentoDT =
                _DescontoFidelidadeAdministradoraAbastecimentoDAL._consultar(Me.BDados, CdAbastecimento, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)

            ' One BO per row; each BO gets Me.BDados so that later saves from it go through the
            ' same connection wrapper.
            While _DescontoFidelidadeAdministradoraAbastecimentoDT.Read
                Dim oDescontoFidelidadeAdministradoraAbastecimentoBO As _
                    New DescontoFidelidadeAdministradoraAbastecimentoBO(Me.BDados)

                With oDescontoFidelidadeAdministradoraAbastecimentoBO

                    ' Every column follows the same rule: a DBNull becomes 0, so a row with
                    ' Cd_PessoaUsuaria NULL yields a BO with CdPessoaUsuaria = 0,
                    ' indistinguishable from a stored 0.
                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade")
                    Else
                        ' A NULL discount per unit reads as 0.00, so callers cannot tell a missing
                        ' discount from a zero one.
                        .VlDescontoPorUnidade = 0.00
                    End If

                    ' The stored No_CheckSum is carried onto the BO as read, alongside the data
                    ' fields.
                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _Retorno.Add(oDescontoFidelidadeAdministradoraAbastecimentoBO)

            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, reaches the caller after the
            ' Finally block has run.
            Throw ex
        Finally
            ' Runs on success and on failure; the connection is closed first, then the reader.
            BDados.FecharConexao()
            ' The reader is still Nothing when the failure happens before the DAL call, such as a
            ' refused permission, hence the check.
            If Not _DescontoFidelidadeAdministradoraAbastecimentoDT Is Nothing Then
                _DescontoFidelidadeAdministradoraAbastecimentoDT.Close()
            End If
        End Try
        Return _Retorno
    End Function
#End Region

#Region "OBTER"
    ''' <summary>
    ''' Looks up one record by abastecimento and user person. With the And test, the call fails only
    ''' when both codes are 0: (0, 0) throws, while (0, 15) or (42, 0) reach the DAL.
    ''' </summary>
    Public Function Obter(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As DescontoFidelidadeAdministradoraAbastecimentoBO
        If CdAbastecimento = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New System.Exception("Erro na consulta da DescontoFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")
        End If
        ' The DAL is created before the Try, so a failure here leaves the connection unopened and
        ' skips the Finally block.
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDAL As IDescontoFidelidadeAdministradoraAbastecimentoDAL =
            FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDT As Common.DbDataReader = Nothing
        Dim _Retorno As DescontoFidelidadeAdministradoraAbastecimentoBO = Nothing

        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DescontoFidelidadeAdministradoraAbastecimentoDT =
                _DescontoFidelidadeAdministradoraAbastecimentoDAL._obter(Me.BDados, CdAbastecimento, CdPessoaUsuaria)

            ' Only the first row is mapped; any further rows the DAL returns are ignored. With no
            ' row, _Retorno stays Nothing and Nothing is returned.
            If _DescontoFidelidadeAdministradoraAbastecimentoDT.Read Then

                Dim oDescontoFidelidadeAdministradoraAbastecimentoBO As _
                    New DescontoFidelidadeAdministradoraAbastecimentoBO(Me.BDados)

                With oDescontoFidelidadeAdministradoraAbastecimentoBO

                    ' Same DBNull-to-zero mapping as Consultar; a change to the columns has to be
                    ' repeated in all four readers of this class.
                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade")
                    Else
                        .VlDescontoPorUnidade = 0.00
                    End If

                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _Retorno = oDescontoFidelidadeAdministradoraAbastecimentoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection even when the read or the permission check fails, then closes
            ' the reader if one was opened.
            BDados.FecharConexao()
            If Not _DescontoFidelidadeAdministradoraAbastecimentoDT Is Nothing Then
                _DescontoFidelidadeAdministradoraAbastecimentoDT.Close()
            End If
        End Try
        Return _Retorno
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Same query and mapping as Consultar, but without AbrirConexao or FecharConexao: the caller
    ''' must open BDados before calling and close it afterwards, which lets it run inside a caller's
    ''' transaction on a shared BancoDeDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAbastecimento As Integer = Nothing, Optional ByVal CdDescontoFidelidadeAdministradora As Integer = Nothing, Optional ByVal CdPessoaUsuaria As Integer = Nothing) As List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDAL As IDescontoFidelidadeAdministradoraAbastecimentoDAL =
                                        FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDT As Common.DbDataReader = Nothing
        Dim _Retorno As New List(Of DescontoFidelidadeAdministradoraAbastecimentoBO)

        Try

            ' The permission check still runs here, so Contexto._obterUsuario is called on the
            ' caller's open connection.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DescontoFidelidadeAdministradoraAbastecimentoDT =
                         _DescontoFidelidadeAdministradoraAbastecimentoDAL._consultar(Me.BDados, CdAbastecimento, CdDescontoFidelidadeAdministradora, CdPessoaUsuaria)

            While _DescontoFidelidadeAdministradoraAbastecimentoDT.Read

                Dim oDescontoFidelidadeAdministradoraAbastecimentoBO As _
                    New DescontoFidelidadeAdministradoraAbastecimentoBO(Me.BDados)

                With oDescontoFidelidadeAdministradoraAbastecimentoBO


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade")
                    Else
                        .VlDescontoPorUnidade = 0.00
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                _Retorno.Add(oDescontoFidelidadeAdministradoraAbastecimentoBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed in Finally; the connection is left open for the caller.
            If Not _DescontoFidelidadeAdministradoraAbastecimentoDT Is Nothing Then
                _DescontoFidelidadeAdministradoraAbastecimentoDT.Close()
            End If
        End Try
        Return _Retorno
    End Function

    ''' <summary>
    ''' Connection-neutral form of Obter: the same (0, 0) guard and first-row-only mapping, with the
    ''' connection opened and closed by the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdAbastecimento As Integer, ByRef CdPessoaUsuaria As Integer) As DescontoFidelidadeAdministradoraAbastecimentoBO
        If CdAbastecimento = Nothing And CdPessoaUsuaria = Nothing Then
            Throw New System.Exception("Erro na consulta da DescontoFidelidadeAdministradoraAbastecimento, não foi informado o código para pesquisa")
        End If
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDAL As IDescontoFidelidadeAdministradoraAbastecimentoDAL =
                                        FabricaDeDados.FabricarDescontoFidelidadeAdministradoraAbastecimentoDAL
        Dim _DescontoFidelidadeAdministradoraAbastecimentoDT As Common.DbDataReader = Nothing
        Dim _Retorno As DescontoFidelidadeAdministradoraAbastecimentoBO = Nothing

        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _DescontoFidelidadeAdministradoraAbastecimentoDT =
                         _DescontoFidelidadeAdministradoraAbastecimentoDAL._obter(Me.BDados, CdAbastecimento, CdPessoaUsuaria)

            ' Returns Nothing when the DAL yields no row, just as Obter does.
            If _DescontoFidelidadeAdministradoraAbastecimentoDT.Read Then

                Dim oDescontoFidelidadeAdministradoraAbastecimentoBO As _
                                        New DescontoFidelidadeAdministradoraAbastecimentoBO(Me.BDados)

                With oDescontoFidelidadeAdministradoraAbastecimentoBO


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento") Is DBNull.Value Then
                        .CdAbastecimento = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_Abastecimento")
                    Else
                        .CdAbastecimento = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora") Is DBNull.Value Then
                        .CdDescontoFidelidadeAdministradora = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_DescontoFidelidadeAdministradora")
                    Else
                        .CdDescontoFidelidadeAdministradora = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = _DescontoFidelidadeAdministradoraAbastecimentoDT("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade") Is DBNull.Value Then
                        .VlDescontoPorUnidade = _DescontoFidelidadeAdministradoraAbastecimentoDT("Vl_DescontoPorUnidade")
                    Else
                        .VlDescontoPorUnidade = 0.00
                    End If


                    If Not _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = _DescontoFidelidadeAdministradoraAbastecimentoDT("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _Retorno = oDescontoFidelidadeAdministradoraAbastecimentoBO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' As in _consultar, only the reader is closed here, never the connection.
            If Not _DescontoFidelidadeAdministradoraAbastecimentoDT Is Nothing Then
                _DescontoFidelidadeAdministradoraAbastecimentoDT.Close()
            End If
        End Try
        Return _Retorno
    End Function

#Region "MANIPULA o BO"

    ''' <summary>
    ''' Saves a batch in one new transaction. The permission check runs on a connection that is
    ''' closed again before the scope is created, so the writes run on a connection opened inside
    ''' the scope.
    ''' </summary>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As  _
                                                List(Of DescontoFidelidadeAdministradoraAbastecimentoBO))
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            ' RequiresNew keeps this batch independent of any ambient transaction the caller has,
            ' so a caller's rollback does not undo it and this rollback does not undo the caller's
            ' work.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each registro As DescontoFidelidadeAdministradoraAbastecimentoBO In DescontoFidelidadeAdministradoraAbastecimentoBO
                    ' Records whose FoiAtualizado is False are skipped, so an unchanged list, or
                    ' an empty one, commits with no writes.
                    If registro.FoiAtualizado Then
                        ' Each BO is pointed at this class's BancoDeDados before saving, so every
                        ' write in the loop uses the connection opened inside the scope.
                        registro.DefinirBDados(Me.BDados)
                        registro._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded; an exception skips Complete, and
                ' disposing the scope then rolls back all saves of the batch.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes whatever connection is open on the way out, whether from the permission check
            ' or from the transaction.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record form: unlike the list overload it does not look at FoiAtualizado and always
    ''' calls _salvar, inside its own RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As  _
                                                  DescontoFidelidadeAdministradoraAbastecimentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            Me.BDados.FecharConexao()

            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                DescontoFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(Me.BDados)
                DescontoFidelidadeAdministradoraAbastecimentoBO._salvar()
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty BO bound to BDados, after an "Alterar" permission check and not an
    ''' "Incluir" one.
    ''' </summary>
    Public Function Novo() As DescontoFidelidadeAdministradoraAbastecimentoBO
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO is built before Finally closes the connection, so it holds the BancoDeDados
            ' object but no open connection.
            Return New DescontoFidelidadeAdministradoraAbastecimentoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer the BO's _incluir gives back. There is no TransactionScope here, so
    ''' the insert runs on the plain connection and commits on its own terms.
    ''' </summary>
    Public Function Incluir(ByRef DescontoFidelidadeAdministradoraAbastecimento As  _
                            DescontoFidelidadeAdministradoraAbastecimentoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The BO is rebound to this class's BancoDeDados even if it was created by another
            ' instance.
            DescontoFidelidadeAdministradoraAbastecimento.DefinirBDados(Me.BDados)
            Return DescontoFidelidadeAdministradoraAbastecimento._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Update runs on the plain connection opened for the permission check, without a
    ''' TransactionScope, unlike the Salvar overloads.
    ''' </summary>
    Public Sub Alterar(ByRef DescontoFidelidadeAdministradoraAbastecimento As  _
                            DescontoFidelidadeAdministradoraAbastecimentoBO)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            DescontoFidelidadeAdministradoraAbastecimento.DefinirBDados(Me.BDados)
            DescontoFidelidadeAdministradoraAbastecimento._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every record in the list, with no FoiAtualizado filter, in one new transaction; one
    ''' failed _excluir rolls back all the deletes of the batch.
    ''' </summary>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As List(Of DescontoFidelidadeAdministradoraAbastecimentoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            ' The connection is closed after the permission check and reopened inside the scope,
            ' so the deletes run under the new transaction.
            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each registro As DescontoFidelidadeAdministradoraAbastecimentoBO In DescontoFidelidadeAdministradoraAbastecimentoBO
                    registro.DefinirBDados(Me.BDados)
                    registro._excluir()
                Next
                ' Commits only after the whole loop has finished; an exception leaves Complete
                ' uncalled and the scope rolls back on dispose.
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete, wrapped in its own RequiresNew transaction just like the list form.
    ''' </summary>
    Public Sub Excluir(ByRef DescontoFidelidadeAdministradoraAbastecimentoBO As DescontoFidelidadeAdministradoraAbastecimentoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            Me.BDados.FecharConexao()

            Using escopo As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                DescontoFidelidadeAdministradoraAbastecimentoBO.DefinirBDados(Me.BDados)
                DescontoFidelidadeAdministradoraAbastecimentoBO._excluir()
                escopo.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Acesso"
    ''' <summary>
    ''' Loads the current user through Contexto._obterUsuario with this BDados, then decides by
    ''' operation name: each of Consultar, Incluir, Alterar, Excluir and Imprimir returns True, and
    ''' any other name throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _Permitido As Boolean = False
        Dim _UsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _Permitido = True
            Case "Incluir"
                _Permitido = True
            Case "Alterar"
                _Permitido = True
            Case "Excluir"
                _Permitido = True
            Case "Imprimir"
                _Permitido = True
            Case Else
                ' A name outside the list, such as a misspelled "Alterar", fails with this message
                ' rather than silently denying access.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _Permitido
    End Function
#End Region

End Class
