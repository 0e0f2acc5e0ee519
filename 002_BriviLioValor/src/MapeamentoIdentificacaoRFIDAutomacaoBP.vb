' Reads and writes MapeamentoIdentificacaoRFIDAutomacao records, each identified by the triple
' CdAutomacaoBomba, CdPessoaUsuaria and DsIdentificadorCartao and carrying NoPosicaoRegistro and
' NoCheckSum. Each public method opens the shared BancoDeDados connection and runs
' _acessoPermitido. It then either reads rows through a DAL obtained from FabricaDeDados and
' copies them into MapeamentoIdentificacaoRFIDAutomacaoBO objects, or binds a BO to the connection
' with DefinirBDados and calls the BO's own _salvar, _incluir, _alterar or _excluir. The
' connection is closed again in each method's Finally. The Friend methods never open or close
' BDados, so they expect a caller that already holds the connection open, typically one that built
' this class through the Friend constructor. Saves and deletes run inside a new TransactionScope,
' while inserts and updates do not.
Imports System.Data.Common
Imports System.Transactions
Imports BriviLio.Valor.Comum

''' <summary>Grupo de MapeamentoIdentificacaoRFIDAutomacao</summary>
Public Class MapeamentoIdentificacaoRFIDAutomacaoBP

    ''' <summary>
    ''' Connection wrapper used by every method and handed to each BO created or bound here; it is
    ''' set only by a constructor and never replaced afterwards.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Stored as given by the constructor and read only when _acessoPermitido passes it to
    ''' Contexto._obterUsuario.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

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

#Region "Construtores"

    ''' <summary>
    ''' Always throws, so an instance can only be built by naming a module or by passing an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe MapeamentoIdentificacaoRFIDAutomacaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets its own BancoDeDados, built with that module and an empty second
    ''' argument. A module value that is not listed here leaves _BDados as Nothing, and any later
    ''' method that touches BDados then fails on the null reference.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.DeskTopWindows
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DeskTopWindows, "")
            Case Enumerador.ModuloSistema.WindowsServices
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.WindowsServices, "")
            Case Enumerador.ModuloSistema.UnidadeDeTerminalConsulta
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.UnidadeDeTerminalConsulta, "")
            Case Enumerador.ModuloSistema.AplicativoMobile
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoMobile, "")
            Case Enumerador.ModuloSistema.AplicativoAutoAtendimento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoAutoAtendimento, "")
            Case Enumerador.ModuloSistema.AplicativoGarcom
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoGarcom, "")
            Case Enumerador.ModuloSistema.AplicativoMobileFrota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoMobileFrota, "")
            Case Enumerador.ModuloSistema.AplicativoRelogioPresenca
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoRelogioPresenca, "")
            Case Enumerador.ModuloSistema.AplicativoMobileEstoque
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoMobileEstoque, "")
            Case Enumerador.ModuloSistema.AplicativoMobileOrdemProducao
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.AplicativoMobileOrdemProducao, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares the caller's BancoDeDados instead of creating one, which lets the Friend methods
    ''' below work on a connection the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#End Region

#Region "Eventos"

    Public Delegate Sub AndamentoMapeamentoIdentificacaoRFIDAutomacaoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoMapeamentoIdentificacaoRFIDAutomacao As AndamentoMapeamentoIdentificacaoRFIDAutomacaoEventHandler

#End Region

#Region "Consultar"

    ''' <summary>
    ''' Consulta MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Public Function Consultar(Optional CdAutomacaoBomba As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DsIdentificadorCartao As String = "") As List(Of MapeamentoIdentificacaoRFIDAutomacaoBO)

        ' A DAL is obtained from FabricaDeDados on each call, and BDados is passed explicitly to
        ' every DAL method.
        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        ' Initialized to Nothing so the Finally block can tell whether a reader was ever produced,
        ' for example when the permission check throws first.
        Dim drMapeamentoIdentificacaoRFIDAutomacao As DbDataReader = Nothing
        Dim MapeamentoIdentificacaoRFIDAutomacaoListaBO As New List(Of MapeamentoIdentificacaoRFIDAutomacaoBO)()

        Try
            ' The connection must be open before _acessoPermitido, because that check loads the
            ' user through Contexto._obterUsuario with BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Omitted arguments arrive as 0, 0 and "" because an Integer set to Nothing is 0. For
            ' example, Consultar() passes (BDados, 0, 0, "") and Consultar(CdPessoaUsuaria:=7)
            ' passes (BDados, 0, 7, "").
            drMapeamentoIdentificacaoRFIDAutomacao = _MapeamentoIdentificacaoRFIDAutomacaoDAL._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Each row becomes a new BO bound to BDados. An empty result yields an empty list,
            ' never Nothing.
            While drMapeamentoIdentificacaoRFIDAutomacao.Read()
                Dim MapeamentoIdentificacaoRFIDAutomacaoBO As New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)

                With MapeamentoIdentificacaoRFIDAutomacaoBO
                    ' Every column is tested for DBNull before conversion, because CInt or CStr on
                    ' DBNull would throw. Null integers become 0 and a null card identifier
                    ' becomes String.Empty. So a row with No_CheckSum NULL and No_PosicaoRegistro
                    ' 3 gives NoCheckSum 0 and NoPosicaoRegistro 3, and a stored 0 cannot be told
                    ' apart from NULL.
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is DBNull.Value Then
                        .CdAutomacaoBomba = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is DBNull.Value Then
                        .DsIdentificadorCartao = CStr(drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao"))
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro") Is DBNull.Value Then
                        .NoPosicaoRegistro = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro"))
                    Else
                        .NoPosicaoRegistro = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                MapeamentoIdentificacaoRFIDAutomacaoListaBO.Add(MapeamentoIdentificacaoRFIDAutomacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure alike, so the connection opened above is closed in
            ' every case; the reader, if one was returned, is closed after it.
            BDados.FecharConexao()
            If (drMapeamentoIdentificacaoRFIDAutomacao IsNot Nothing) Then
                drMapeamentoIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        Return MapeamentoIdentificacaoRFIDAutomacaoListaBO
    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Obtem uma MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Public Function Obter(ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As MapeamentoIdentificacaoRFIDAutomacaoBO

        ' Rejects the call only when all three keys are at their defaults: Obter(0, 0, "") throws,
        ' while Obter(5, 0, "") proceeds. A Nothing card string also counts as empty, because VB
        ' string equality treats Nothing as "". The guard runs before the connection is opened, so
        ' it needs no cleanup.
        If CdAutomacaoBomba = Nothing And CdPessoaUsuaria = Nothing And DsIdentificadorCartao = String.Empty Then
            Throw New Exception("Erro na consulta da MapeamentoIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")
        End If

        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        ' Not explicitly initialized, but VB locals start as Nothing, so the IsNot Nothing test in
        ' Finally still works if the permission check throws before assignment.
        Dim drMapeamentoIdentificacaoRFIDAutomacao As DbDataReader
        Dim MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO = Nothing

        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drMapeamentoIdentificacaoRFIDAutomacao = _MapeamentoIdentificacaoRFIDAutomacaoDAL._obter(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Only the first row is read and any further rows are ignored. If the DAL returns no
            ' row, the method returns Nothing, so callers must test the result.
            If drMapeamentoIdentificacaoRFIDAutomacao.Read Then

                MapeamentoIdentificacaoRFIDAutomacaoBO = New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)

                With MapeamentoIdentificacaoRFIDAutomacaoBO

                    ' Same DBNull-to-default mapping as Consultar. Keep the four copies of this
                    ' mapping in step when a column is added or renamed.
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is DBNull.Value Then
                        .CdAutomacaoBomba = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is DBNull.Value Then
                        .DsIdentificadorCartao = CStr(drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao"))
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro") Is DBNull.Value Then
                        .NoPosicaoRegistro = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro"))
                    Else
                        .NoPosicaoRegistro = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If (drMapeamentoIdentificacaoRFIDAutomacao IsNot Nothing) Then
                drMapeamentoIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        Return MapeamentoIdentificacaoRFIDAutomacaoBO
    End Function

#End Region

#Region "Consultar_internal"

    ''' <summary>
    ''' Consulta MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Function _consultar(Optional CdAutomacaoBomba As Integer = Nothing, Optional CdPessoaUsuaria As Integer = Nothing, Optional DsIdentificadorCartao As String = "") As List(Of MapeamentoIdentificacaoRFIDAutomacaoBO)

        ' Internal twin of Consultar, with the same arguments and row mapping. It neither opens
        ' nor closes BDados: the caller must already have the connection open, and it stays open
        ' afterwards.
        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        Dim drMapeamentoIdentificacaoRFIDAutomacao As DbDataReader = Nothing
        Dim MapeamentoIdentificacaoRFIDAutomacaoListaBO As New List(Of MapeamentoIdentificacaoRFIDAutomacaoBO)()

        Try

            ' Permission is still checked here, which calls Contexto._obterUsuario on the caller's
            ' open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Defaults behave as in Consultar: an omitted argument reaches the DAL as 0 or "".
            drMapeamentoIdentificacaoRFIDAutomacao = _MapeamentoIdentificacaoRFIDAutomacaoDAL._consultar(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

            While drMapeamentoIdentificacaoRFIDAutomacao.Read()
                Dim MapeamentoIdentificacaoRFIDAutomacaoBO As New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)

                With MapeamentoIdentificacaoRFIDAutomacaoBO
                    ' The mapping mirrors Consultar exactly, so a change to one copy must be
                    ' repeated in the others.
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is DBNull.Value Then
                        .CdAutomacaoBomba = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is DBNull.Value Then
                        .DsIdentificadorCartao = CStr(drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao"))
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro") Is DBNull.Value Then
                        .NoPosicaoRegistro = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro"))
                    Else
                        .NoPosicaoRegistro = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                MapeamentoIdentificacaoRFIDAutomacaoListaBO.Add(MapeamentoIdentificacaoRFIDAutomacaoBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally

            ' Only the reader is closed here; the connection is left open for the caller.
            If (drMapeamentoIdentificacaoRFIDAutomacao IsNot Nothing) Then
                drMapeamentoIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        Return MapeamentoIdentificacaoRFIDAutomacaoListaBO
    End Function

#End Region

#Region "Obter_internal"

    ''' <summary>
    ''' Obtem uma MapeamentoIdentificacaoRFIDAutomacao
    ''' </summary>
    Friend Function _obter(ByRef CdAutomacaoBomba As Integer, ByRef CdPessoaUsuaria As Integer, ByRef DsIdentificadorCartao As String) As MapeamentoIdentificacaoRFIDAutomacaoBO

        ' Same all-defaults guard as Obter, thrown before any database access.
        If CdAutomacaoBomba = Nothing And CdPessoaUsuaria = Nothing And DsIdentificadorCartao = String.Empty Then
            Throw New Exception("Erro na consulta da MapeamentoIdentificacaoRFIDAutomacao, não foi informado o código para pesquisa")
        End If

        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        Dim drMapeamentoIdentificacaoRFIDAutomacao As DbDataReader
        Dim MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's already-open BDados, with no AbrirConexao and FecharConexao
            ' pair around it.
            drMapeamentoIdentificacaoRFIDAutomacao = _MapeamentoIdentificacaoRFIDAutomacaoDAL._obter(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

            ' Returns Nothing when no row matches, exactly like Obter.
            If drMapeamentoIdentificacaoRFIDAutomacao.Read Then

                MapeamentoIdentificacaoRFIDAutomacaoBO = New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)

                With MapeamentoIdentificacaoRFIDAutomacaoBO

                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba") Is DBNull.Value Then
                        .CdAutomacaoBomba = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_AutomacaoBomba"))
                    Else
                        .CdAutomacaoBomba = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = CInt(drMapeamentoIdentificacaoRFIDAutomacao("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao") Is DBNull.Value Then
                        .DsIdentificadorCartao = CStr(drMapeamentoIdentificacaoRFIDAutomacao("Ds_IdentificadorCartao"))
                    Else
                        .DsIdentificadorCartao = String.Empty
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro") Is DBNull.Value Then
                        .NoPosicaoRegistro = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_PosicaoRegistro"))
                    Else
                        .NoPosicaoRegistro = Nothing
                    End If
                    If Not drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = CInt(drMapeamentoIdentificacaoRFIDAutomacao("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally

            ' Closes only the reader, so the caller's connection remains usable for its next step.
            If (drMapeamentoIdentificacaoRFIDAutomacao IsNot Nothing) Then
                drMapeamentoIdentificacaoRFIDAutomacao.Close()
            End If
        End Try

        Return MapeamentoIdentificacaoRFIDAutomacaoBO
    End Function

#End Region

#Region "Salvar"
    ''' <summary>
    ''' Salva ou Insere uma MapeamentoIdentificacaoRFIDAutomacao no banco de dados
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacaoBO">Objeto da classe Business a ser incluído no sistema</param>
    Public Sub Salvar(ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As List(Of MapeamentoIdentificacaoRFIDAutomacaoBO))
        Try
            ' The connection is opened only long enough for the permission check and is closed
            ' again before the transaction scope is created.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Closed here so that the reopen inside the TransactionScope happens while the new
            ' ambient transaction is current; a connection opened before the scope exists is not
            ' opened under it.
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has one, so
            ' these saves commit or roll back on their own, whatever the outer scope does.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each Item As MapeamentoIdentificacaoRFIDAutomacaoBO In MapeamentoIdentificacaoRFIDAutomacaoBO
                    ' Only items whose FoiAtualizado() is True are written. For a list of three
                    ' items where two report changes, _salvar runs twice and the third is skipped.
                    ' An empty list just completes an empty transaction.
                    If Item.FoiAtualizado() = True Then
                        ' DefinirBDados must come before _salvar so the item writes through the
                        ' connection opened inside the scope, not through whatever BancoDeDados it
                        ' was created with.
                        Item.DefinirBDados(BDados)
                        Item._salvar()
                    End If
                Next
                ' Reached only if every _salvar succeeded. An exception leaves the Using block
                ' without Complete, so disposing the scope rolls back every item saved so far in
                ' this call.
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection reopened inside the scope, and also runs when the permission
            ' check or a save threw.
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva ou Insere uma MapeamentoIdentificacaoRFIDAutomacao no banco de dados
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacaoBO">Objeto da classe Business a ser incluído no sistema</param>
	Public Sub Salvar(ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO)
		' Follows the same open, check, close and reopen-in-scope sequence as the list overload,
		' but for one item and without the FoiAtualizado filter, so the item is saved even if it
		' reports no change.
		Try

			BDados.AbrirConexao()

			If Not _acessoPermitido("Alterar") Then
				Throw New ErroGenericoException("Usuário não tem permissão para salvar")
			End If

			BDados.FecharConexao()
			Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()

				' Binds the item to the connection opened under the new transaction before it
				' saves itself.
				MapeamentoIdentificacaoRFIDAutomacaoBO.DefinirBDados(BDados)
				MapeamentoIdentificacaoRFIDAutomacaoBO._salvar()
				' Without this call the single save is rolled back when the scope is disposed.
				transacao.Complete()
			End Using

		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

#End Region

#Region "Novo"

    ''' <summary>
    ''' Cria uma nova instância de uma MapeamentoIdentificacaoRFIDAutomacaoBO
    ''' </summary>
    ''' <returns>Um objeto da classe MapeamentoIdentificacaoRFIDAutomacaoBO</returns>
    Public Function Novo() As MapeamentoIdentificacaoRFIDAutomacaoBO

        Try

            ' Requires the "Alterar" permission, not "Incluir".
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' The returned BO holds BDados, but the Finally closes the connection before the
            ' caller receives the object.
            Return New MapeamentoIdentificacaoRFIDAutomacaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
#End Region

#Region "Incluir"

    ''' <summary>
    ''' Inclui uma nova MapeamentoIdentificacaoRFIDAutomacaoBO no sistema
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacao">Objeto da classe Business a ser incluído no sistema</param>
    ''' <returns>Indice da MapeamentoIdentificacaoRFIDAutomacao</returns>
    Public Function Incluir(ByRef MapeamentoIdentificacaoRFIDAutomacao As MapeamentoIdentificacaoRFIDAutomacaoBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ' No TransactionScope is used here: _incluir runs on the plain open connection.
            MapeamentoIdentificacaoRFIDAutomacao.DefinirBDados(BDados)

			' The Integer from _incluir is returned as is; the return value is computed first, and
			' only then does the Finally close the connection.
			Return MapeamentoIdentificacaoRFIDAutomacao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
#End Region

#Region "Alterar"

    ''' <summary>
    ''' Altera uma MapeamentoIdentificacaoRFIDAutomacaoBO no sistema
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacao">Objeto da classe Business com os dados alterados</param>
    Public Sub Alterar(ByRef MapeamentoIdentificacaoRFIDAutomacao As MapeamentoIdentificacaoRFIDAutomacaoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Like Incluir, _alterar runs with the connection open but without any transaction
            ' added by this class.
            MapeamentoIdentificacaoRFIDAutomacao.DefinirBDados(BDados)

            MapeamentoIdentificacaoRFIDAutomacao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub
#End Region

#Region "Excluir"

    ''' <summary>
    ''' Remove uma coleção de MapeamentoIdentificacaoRFIDAutomacao no sistema
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacaoBO">Objetos da classe Business a serem excluídos do sistema</param>
	Public Sub Excluir(ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As List(Of MapeamentoIdentificacaoRFIDAutomacaoBO), Optional ByVal IcSincronizando As Boolean = False)

		Try
			' Same pattern as Salvar: the connection is opened for the permission check, closed,
			' and then reopened inside a RequiresNew scope.
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			BDados.FecharConexao()
			Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Every item in the list is deleted, with no FoiAtualizado filter. All deletions
				' share one transaction, so a failure on any item rolls back the ones already
				' removed in this call.
				For Each Item As MapeamentoIdentificacaoRFIDAutomacaoBO In MapeamentoIdentificacaoRFIDAutomacaoBO
					Item.DefinirBDados(BDados)
					Item._excluir()
				Next
				' Commits only after the loop finishes without an exception.
				transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try
	End Sub

    ''' <summary>
    ''' Remove uma MapeamentoIdentificacaoRFIDAutomacao no sistema
    ''' </summary>
    ''' <param name="MapeamentoIdentificacaoRFIDAutomacaoBO">Objeto da classe Business a ser excluído do sistema</param>
	Public Sub Excluir(ByRef MapeamentoIdentificacaoRFIDAutomacaoBO As MapeamentoIdentificacaoRFIDAutomacaoBO, Optional ByVal IcSincronizando As Boolean = False)

		Try
			' Opened for the permission check only; the delete itself runs on the connection
			' reopened inside the scope.
			BDados.AbrirConexao()

			If Not _acessoPermitido("Excluir") Then
				Throw New ErroGenericoException("Usuário não tem permissão para excluir")
			End If

			BDados.FecharConexao()
			Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
				BDados.AbrirConexao()
				' Bound to the scoped connection first, so the single deletion is committed by
				' Complete or rolled back when the scope is disposed.
				MapeamentoIdentificacaoRFIDAutomacaoBO.DefinirBDados(BDados)
				MapeamentoIdentificacaoRFIDAutomacaoBO._excluir()
				transacao.Complete()
			End Using
		Catch ex As Exception
			Throw ex
		Finally
			BDados.FecharConexao()
		End Try

	End Sub

#End Region

#Region "AcessoPermitido"

    ''' <summary>
    ''' Retorna se o usuário possui permissão de acessos
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean

        Dim booAcessoPermitido As Boolean = False

        ' The user is loaded first, so an error from Contexto._obterUsuario propagates before any
        ' method name is examined.
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' Each of the five recognized names yields True. Any other name, such as a misspelled
        ' "Alterar", throws ErroGenericoException instead of returning False.
        Select Case dsMetodo
            Case "Consultar"
                booAcessoPermitido = True
            Case "Incluir"
                booAcessoPermitido = True
            Case "Alterar"
                booAcessoPermitido = True
            Case "Excluir"
                booAcessoPermitido = True
            Case "Imprimir"
                booAcessoPermitido = True
            Case Else
                ' The message embeds the requested name followed by the instruction to contact
                ' support.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select

        Return booAcessoPermitido

    End Function

#End Region

#Region "AlterarTodasNoPosicaoRegistroNoMapeamento_Internal"

    ''' <summary>
    ''' Limpa o número da posição de registro de todos os mapeamentos
    ''' </summary>
    Friend Sub _limparTodasNoPosicaoRegistroNoMapeamento()

        ' Relies on the caller having BDados open. This method neither checks permissions nor
        ' opens or closes the connection, and it affects every mapping, not one key.
        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        _MapeamentoIdentificacaoRFIDAutomacaoDAL._limparTodasNoPosicaoRegistroNoMapeamento(BDados)

    End Sub

#End Region

#Region "AlterarNoPosicaoRegistroNoMapeamento_Internal"

    ''' <summary>
    ''' Limpa o número da posição de registro do mapeamento
    ''' </summary>
    Friend Sub _limparNoPosicaoRegistroNoMapeamento(ByVal CdAutomacaoBomba As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorCartao As String)

        ' Passes the three key values straight to the DAL with no guard, unlike Obter, so a call
        ' with 0, 0 and "" reaches the DAL unchanged.
        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        _MapeamentoIdentificacaoRFIDAutomacaoDAL._limparNoPosicaoRegistroNoMapeamento(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

    End Sub
#End Region

#Region "VerificarSeIdentificacaoEstaSalvaNaAutomacao_Internal"

    ''' <summary>
    ''' Verifica se a identificação está salva na automação
    ''' </summary>
    Friend Function _verificarSeIdentificacaoEstaSalvaNaAutomacao(ByVal CdAutomacaoBomba As Integer, ByVal CdPessoaUsuaria As Integer, ByVal DsIdentificadorCartao As String) As Integer

        ' Like the other Friend helpers, this uses the caller's open connection and performs no
        ' permission check.
        Dim _MapeamentoIdentificacaoRFIDAutomacaoDAL As IMapeamentoIdentificacaoRFIDAutomacaoDAL = FabricaDeDados.FabricarMapeamentoIdentificacaoRFIDAutomacaoDAL()
        ' Assigning to the function name sets the return value, so the Integer comes back
        ' unchanged from the DAL.
        _verificarSeIdentificacaoEstaSalvaNaAutomacao = _MapeamentoIdentificacaoRFIDAutomacaoDAL._verificarSeIdentificacaoEstaSalvaNaAutomacao(BDados, CdAutomacaoBomba, CdPessoaUsuaria, DsIdentificadorCartao)

    End Function
#End Region

End Class
