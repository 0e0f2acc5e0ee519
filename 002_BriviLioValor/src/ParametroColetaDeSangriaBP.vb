' Provides the business layer for ParametroColetaDeSangriaBO records. It reads them through an
' IParametroColetaDeSangriaDAL obtained from FabricaDeDados, and it writes them by handing its own
' BancoDeDados to each BO and calling that BO's _salvar, _incluir, _alterar or _excluir. Every
' operation shares the single _BDados set at construction. Each public method opens that
' connection, runs _acessoPermitido for the user in _usuarioVO, does its work and closes the
' connection in a Finally block. The Salvar and Excluir overloads close the connection after the
' check and reopen it inside a new TransactionScope, so each batch is completed or dropped as one
' unit. The Friend _consultar and _obter variants neither open nor close BDados and leave
' connection handling to their caller.
Imports BriviLio.Valor.Comum

Public Class ParametroColetaDeSangriaBP
    ''' <summary>
    ''' The one BancoDeDados used by every query, permission check and save in this instance; it is
    ''' also passed into each BO built or saved here, so they all work on the same connection.
    ''' </summary>
    Dim _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the current user; _acessoPermitido resolves it through Contexto._obterUsuario
    ''' before each operation.
    ''' </summary>
    Dim _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and a user, or with an
    ''' existing BancoDeDados through the Friend constructor.
    ''' </summary>
    Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroColetaDeSangriaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Creates a fresh BancoDeDados for the given module. Each listed case builds it with that same
    ''' module value and an empty second argument. A module value outside the listed cases leaves
    ''' _BDados as Nothing.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.ModuloAdministrativo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloAdministrativo, "")
            Case Enumerador.ModuloSistema.ModuloFiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloFiscal, "")
            Case Enumerador.ModuloSistema.ModuloOperacional
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloOperacional, "")
            Case Enumerador.ModuloSistema.ModuloSeguranca
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloSeguranca, "")
            Case Enumerador.ModuloSistema.ModuloFinanceiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloFinanceiro, "")
            Case Enumerador.ModuloSistema.ModuloFinanceiroCaixa
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloFinanceiroCaixa, "")
            Case Enumerador.ModuloSistema.ModuloOperacionalColeta
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloOperacionalColeta, "")
            Case Enumerador.ModuloSistema.ModuloOperacionalEntrega
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloOperacionalEntrega, "")
            Case Enumerador.ModuloSistema.ModuloOperCX
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloOperCX, "")
            Case Enumerador.ModuloSistema.ModuloRH
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloRH, "")
            Case Enumerador.ModuloSistema.ModuloComissao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.ModuloComissao, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados that the calling component already holds, so work done here, including
    ''' the Friend _consultar and _obter, runs on that caller's connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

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

    Public Event AndamentoParametroColetaDeSangria(DsAndamento As String)

    ''' <summary>
    ''' Returns one BO per row that the DAL's _consultar yields, in reader order; a reader with no
    ''' rows gives an empty list, never Nothing. The four codes are passed to the DAL unchanged, so
    ''' the default values reach it as 0.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroColetaDeSangriaBO)

        Dim _parametroColetaDeSangriaDAL As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim _dtReader As System.Data.Common.DbDataReader = Nothing
        Dim _resultado As New List(Of ParametroColetaDeSangriaBO)
        Try

            ' The connection is opened first and the check runs second, so a refused or failing
            ' check still reaches the Finally that closes the connection.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dtReader = _parametroColetaDeSangriaDAL._consultar(Me.BDados, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

            Do While _dtReader.Read()

                ' Each BO receives BDados when it is created, so later operations on it use this
                ' same BancoDeDados.
                Dim _ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(Me.BDados)
                With _ParametroColetaDeSangriaBO

                    ' NULL columns are mapped to 0 or False rather than left unset, so a row with
                    ' a NULL Cd_Agencia yields CdAgencia = 0 and can no longer be told apart from
                    ' a stored 0.
                    If _dtReader.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(_dtReader.Item("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If


                    If _dtReader.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(_dtReader.Item("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If


                    If _dtReader.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(_dtReader.Item("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If


                    If _dtReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dtReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    ' If the column holds a number, CType turns any nonzero value such as 1 into
                    ' True; NULL becomes False.
                    If _dtReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dtReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If


                    ' A value that cannot be converted to Integer makes CType throw, and that
                    ' aborts the whole query instead of skipping the row.
                    If _dtReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dtReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _resultado.Add(_ParametroColetaDeSangriaBO)

            Loop

        Catch ex As Exception
            ' The Finally runs before this exception reaches the caller, so the caller gets the
            ' exception and never a partial list.
            Throw ex
        Finally
            ' Closes the connection on both success and error. The reader is closed only if the
            ' DAL returned one, since _dtReader stays Nothing when the failure happens before
            ' _consultar returns.
            Me.BDados.FecharConexao()
            If _dtReader IsNot Nothing Then
                _dtReader.Close()
            End If
        End Try

        Return _resultado

    End Function

    ''' <summary>
    ''' Loads the record for CdPessoaUsuaria and returns Nothing when there is no row, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As ParametroColetaDeSangriaBO

        ' A zero code is rejected before any connection is opened. For example, Obter(0) throws a
        ' plain Exception, while Obter(5) with no matching row returns Nothing.
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim _parametroColetaDeSangriaDAL As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim _dtReader As System.Data.Common.DbDataReader = Nothing
        Dim _resultado As ParametroColetaDeSangriaBO = Nothing
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dtReader = _parametroColetaDeSangriaDAL._obter(Me.BDados, CdPessoaUsuaria)

            ' Only the first row is mapped; any further rows are discarded when the reader is
            ' closed.
            If _dtReader.Read() Then

                Dim _ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(Me.BDados)
                With _ParametroColetaDeSangriaBO

                    If _dtReader.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(_dtReader.Item("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If


                    If _dtReader.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(_dtReader.Item("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If


                    If _dtReader.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(_dtReader.Item("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If


                    If _dtReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dtReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If _dtReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dtReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If


                    If _dtReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dtReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _resultado = _ParametroColetaDeSangriaBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If _dtReader IsNot Nothing Then
                _dtReader.Close()
            End If
        End Try
        Return _resultado
    End Function

    ''' <summary>
    ''' Uses the same mapping as Consultar but neither opens nor closes BDados. It expects the
    ''' caller to manage the connection and leaves it as it found it, so the caller can keep working
    ''' on it afterwards.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdAgencia As Integer = 0, Optional ByVal CdBanco As Integer = 0, Optional ByVal CdConta As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ParametroColetaDeSangriaBO)
        Dim _parametroColetaDeSangriaDAL As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim _dtReader As System.Data.Common.DbDataReader = Nothing
        Dim _resultado As New List(Of ParametroColetaDeSangriaBO)
        Try

            ' The permission check still runs here, so Friend callers face the same rule as public
            ' ones.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dtReader = _parametroColetaDeSangriaDAL._consultar(Me.BDados, CdAgencia, CdBanco, CdConta, CdPessoaUsuaria)

            Do While _dtReader.Read()

                Dim _ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(Me.BDados)
                With _ParametroColetaDeSangriaBO

                    If _dtReader.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(_dtReader.Item("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If


                    If _dtReader.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(_dtReader.Item("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If


                    If _dtReader.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(_dtReader.Item("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If


                    If _dtReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dtReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If _dtReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dtReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If


                    If _dtReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dtReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                _resultado.Add(_ParametroColetaDeSangriaBO)

            Loop

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed; closing BDados here would cut off the caller that owns
            ' the connection.
            If _dtReader IsNot Nothing Then
                _dtReader.Close()
            End If
        End Try

        Return _resultado

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter. It has the same zero-code rejection and first-row mapping, but
    ''' BDados is neither opened nor closed here.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As ParametroColetaDeSangriaBO

        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroColetaDeSangria, não foi informado o código para pesquisa")
        End If

        Dim _parametroColetaDeSangriaDAL As IParametroColetaDeSangriaDAL = FabricaDeDados.FabricarParametroColetaDeSangriaDAL()
        Dim _dtReader As System.Data.Common.DbDataReader = Nothing
        Dim _resultado As ParametroColetaDeSangriaBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            _dtReader = _parametroColetaDeSangriaDAL._obter(Me.BDados, CdPessoaUsuaria)

            If _dtReader.Read() Then

                Dim _ParametroColetaDeSangriaBO As New ParametroColetaDeSangriaBO(Me.BDados)
                With _ParametroColetaDeSangriaBO

                    If _dtReader.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = CType(_dtReader.Item("Cd_Agencia"), Integer)
                    Else
                        .CdAgencia = 0
                    End If


                    If _dtReader.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = CType(_dtReader.Item("Cd_Banco"), Integer)
                    Else
                        .CdBanco = 0
                    End If


                    If _dtReader.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = CType(_dtReader.Item("Cd_Conta"), Integer)
                    Else
                        .CdConta = 0
                    End If


                    If _dtReader.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(_dtReader.Item("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If


                    If _dtReader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(_dtReader.Item("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If


                    If _dtReader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(_dtReader.Item("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _resultado = _ParametroColetaDeSangriaBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If _dtReader IsNot Nothing Then
                _dtReader.Close()
            End If
        End Try
        Return _resultado
    End Function

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True, all inside one TransactionScope; unchanged
    ''' items are skipped without being touched. An empty list still opens and completes an empty
    ''' scope.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroColetaDeSangriaBO As List(Of ParametroColetaDeSangriaBO))

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The connection opened for the check is closed here and reopened inside the scope
            ' below, so the saving work starts under the new transaction rather than on a
            ' connection opened before it existed.
            Me.BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even when the caller is already inside
            ' one, so these saves commit or roll back apart from any outer transaction.
            Using _TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each _ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO In ParametroColetaDeSangriaBO
                    If _ParametroColetaDeSangriaBO.FoiAtualizado Then
                        ' Each BO is rebound to this BancoDeDados before _salvar, because it may
                        ' have been created with a different one, for example by another
                        ' ParametroColetaDeSangriaBP.
                        _ParametroColetaDeSangriaBO.DefinirBDados(Me.BDados)
                        _ParametroColetaDeSangriaBO._salvar()
                    End If
                Next
                ' Complete is reached only if every _salvar succeeded. An exception skips it, and
                ' disposing the scope at End Using then rolls back the transaction.
                _TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex

        Finally
            ' This close covers both the failure path and the connection reopened inside the
            ' scope.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item version of Salvar. Unlike the list overload, it saves without looking at
    ''' FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            Me.BDados.FecharConexao()

            Using _TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ParametroColetaDeSangriaBO.DefinirBDados(Me.BDados)
                ParametroColetaDeSangriaBO._salvar()

                _TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, unsaved BO bound to BDados; the check uses the "Alterar" name. The Finally
    ''' closes the connection after the return value is built, so the BO holds a BancoDeDados that
    ''' stays closed until some later method opens it.
    ''' </summary>
    Public Function Novo() As ParametroColetaDeSangriaBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ParametroColetaDeSangriaBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Inserts through the BO's _incluir and returns whatever Integer that call yields. Unlike
    ''' Salvar and Excluir, it does this with no TransactionScope of its own.
    ''' </summary>
    Public Function Incluir(ByRef ParametroColetaDeSangria As ParametroColetaDeSangriaBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' The BO is rebound to BDados before inserting, so _incluir runs on the connection
            ' just opened and checked.
            ParametroColetaDeSangria.DefinirBDados(Me.BDados)
            Return ParametroColetaDeSangria._incluir()


        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Function

    ''' <summary>
    ''' Updates through _alterar on the connection opened for the check, also without a
    ''' TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroColetaDeSangria As ParametroColetaDeSangriaBO)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ParametroColetaDeSangria.DefinirBDados(Me.BDados)
            ParametroColetaDeSangria._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one new TransactionScope.
    ''' If any _excluir throws, the scope is left uncompleted and is rolled back when disposed.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroColetaDeSangriaBO As List(Of ParametroColetaDeSangriaBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Same close-and-reopen sequence as Salvar, so the deletions start on a connection
            ' opened inside the new scope.
            Me.BDados.FecharConexao()

            Using _TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each _ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO In ParametroColetaDeSangriaBO
                    _ParametroColetaDeSangriaBO.DefinirBDados(Me.BDados)
                    _ParametroColetaDeSangriaBO._excluir()
                Next

                _TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete, using the same check, close and reopen sequence inside its own
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroColetaDeSangriaBO As ParametroColetaDeSangriaBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            Me.BDados.FecharConexao()

            Using _TS As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ParametroColetaDeSangriaBO.DefinirBDados(Me.BDados)
                ParametroColetaDeSangriaBO._excluir()


                _TS.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the current user and then decides by method name. "Consultar", "Incluir",
    ''' "Alterar", "Excluir" and "Imprimir" each return True, and any other name throws
    ''' ErroGenericoException with that name in the message.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim _resultado As Boolean = False

        ' The lookup passes BDados, which is why every public caller opens the connection before
        ' this check. It runs before the name is examined, so it happens even for a name that then
        ' throws.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _resultado = True
            Case "Incluir"
                _resultado = True
            Case "Alterar"
                _resultado = True
            Case "Excluir"
                _resultado = True
            Case "Imprimir"
                _resultado = True
            Case Else
                ' The name is joined with the support text before formatting. For example,
                ' "Gravar" produces a message ending in "Gravar procure o suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return _resultado

    End Function

End Class
