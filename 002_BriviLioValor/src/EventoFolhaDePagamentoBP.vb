''' <summary>
''' Business-layer entry point for payroll event records (EventoFolhaDePagamentoBO), built around a
''' single BancoDeDados that every call opens, uses and closes in a Finally block. The public
''' methods open the connection, ask _acessoPermitido for the matching operation name, and then
''' either read rows through the DAL or hand the shared BancoDeDados to a BO and call that BO's own
''' _salvar, _incluir, _alterar or _excluir. Reads turn each DbDataReader row into a new BO bound to
''' the same BancoDeDados, replacing DBNull columns with 0, False or an empty string. Salvar and
''' Excluir close the connection after the permission check and reopen it inside a new
''' TransactionScope, so a batch commits or rolls back as a whole. The Friend _consultar and _obter
''' neither open nor close the connection, so they rely on a caller that already holds BDados open,
''' typically one built with the Friend constructor that shares the caller's BancoDeDados.
''' </summary>
Public Class EventoFolhaDePagamentoBP
    ''' <summary>
    ''' Data-access wrapper shared by every method of this class and handed to each BO it creates or
    ''' saves; it is set only by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public Sub New()
        ' The parameterless constructor always throws, so an instance can only be built with a
        ' module or with an existing BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe EventoFolhaDePagamentoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module, with an empty string as
    ''' the second argument. A module value matching no Case leaves _BDados as Nothing, and any
    ''' later call that touches BDados then fails with a null reference. The ByRef parameters are
    ''' read but never reassigned.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Endereco
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Endereco, "")
            Case Comum.Enumerador.ModuloSistema.EstrategiaPrecificacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstrategiaPrecificacao, "")
            Case Comum.Enumerador.ModuloSistema.EstruturaMercadologica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EstruturaMercadologica, "")
            Case Comum.Enumerador.ModuloSistema.EventoFinanceiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EventoFinanceiro, "")
            Case Comum.Enumerador.ModuloSistema.EventoFinanceiroContaGerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.EventoFinanceiroContaGerencial, "")
            Case Comum.Enumerador.ModuloSistema.FavorecidoContaCorrente
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FavorecidoContaCorrente, "")
            Case Comum.Enumerador.ModuloSistema.FavorecidoContaCorrenteConvenioCNAB
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FavorecidoContaCorrenteConvenioCNAB, "")
            Case Comum.Enumerador.ModuloSistema.FolhaDePagamento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FolhaDePagamento, "")
            Case Comum.Enumerador.ModuloSistema.FolhaDePagamentoServidorConsignante
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FolhaDePagamentoServidorConsignante, "")
            Case Comum.Enumerador.ModuloSistema.FolhaDePagamentoEventoFolha
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FolhaDePagamentoEventoFolha, "")
            Case Comum.Enumerador.ModuloSistema.FolhaDePagamentoEmprestimo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FolhaDePagamentoEmprestimo, "")
        End Select
        ' Stored for _acessoPermitido, which resolves the user on each call rather than once here.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one, so this class opens, closes and
    ''' transacts on the caller's connection; the Friend _consultar and _obter depend on this
    ''' because they assume the connection is already open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' All methods go through this property instead of the field, so it always returns the
    ''' BancoDeDados chosen at construction.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Handler signature for the progress event below; listeners receive a single string.
    ''' </summary>
    Public Delegate Sub AndamentoEventoFolhaDePagamentoEventHandler(ByVal DsAndamento As String)
    Public Event AndamentoEventoFolhaDePagamento As AndamentoEventoFolhaDePagamentoEventHandler
#Region "Consultar"

    ''' <summary>
    ''' Rotina de consulta que retorna uma lista de Objetos do tipo EventoFolhaDePagamentoBO, passando como parâmetro os argumentos de pesquisa
    ''' </summary>
    ''' <param name="CdContaGerencial">Código da conta gerencial;</param>
    ''' <param name="CdEventoFolhaDePagamento">Código do evento de folha de pagamento;</param>
    ''' <param name="NmEventoFolhaDePagamento">Nome do argumento de pesquisa, este argumento pode ser passado em partes; </param> 
    Public Function Consultar(Optional ByVal CdContaGerencial As Integer = 0, _
                       Optional ByVal CdEventoFolhaDePagamento As Integer = 0, _
                       Optional ByVal CdPessoaUsuaria As Integer = 0, _
                       Optional ByVal NmEventoFolhaDePagamento As String = "", _
                       Optional ByVal NoTipoEventoFolhaDePagamento As Integer = 0) As List(Of EventoFolhaDePagamentoBO)


        ' A new DAL instance is obtained from the factory on every call; it receives BDados on
        ' each query, so it holds no connection of its own.
        Dim EventoFolhaDePagamentoDAL As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL()
        Dim Resultado As System.Data.Common.DbDataReader = Nothing
        Dim ListaEventoFolhaDePagamentoBO As New List(Of EventoFolhaDePagamentoBO)
        Try
            ' The connection must be open before the permission check, because _acessoPermitido
            ' loads the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' All five filters are passed through unchanged, including the defaults 0 and an empty
            ' string; how the DAL treats those defaults decides which rows come back.
            Resultado = EventoFolhaDePagamentoDAL._consultar(BDados, CdContaGerencial, CdEventoFolhaDePagamento, CdPessoaUsuaria, NmEventoFolhaDePagamento, NoTipoEventoFolhaDePagamento)
            ' Each row read becomes one new BO; when the query returns no rows, the loop never
            ' runs and the method returns an empty list, never Nothing.
            While (Resultado.Read())
                ' Each BO is bound to this instance's BancoDeDados, so later BO operations act on
                ' the same connection object.
                Dim EventoFolhaDePagamento As New EventoFolhaDePagamentoBO(BDados)
                With EventoFolhaDePagamento
                    ' Every column follows the same pattern: a DBNull value is replaced by a
                    ' neutral default, so a row whose Nm_ContaGerencial is NULL yields
                    ' NmContaGerencial = "" and one with a NULL Cd_ContaGerencial yields 0.
                    If Not (Resultado.Item("Cd_ContaGerencial") Is DBNull.Value) Then
                        ' The reader returns Object; the value is converted to the property's type
                        ' at run time, so a column whose type cannot convert raises an exception
                        ' that leaves the loop and reaches the Catch.
                        .CdContaGerencial = Resultado.Item("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not (Resultado.Item("Cd_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .CdEventoFolhaDePagamento = Resultado.Item("Cd_EventoFolhaDePagamento")
                    Else
                        .CdEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Resultado.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    ' A NULL synchronization flag is treated as False.
                    If Not (Resultado.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Resultado.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (Resultado.Item("Nm_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .NmEventoFolhaDePagamento = Resultado.Item("Nm_EventoFolhaDePagamento")
                    Else
                        .NmEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .NoTipoEventoFolhaDePagamento = Resultado.Item("No_TipoEventoFolhaDePagamento")
                    Else
                        .NoTipoEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Nm_ContaGerencial") Is DBNull.Value) Then
                        .NmContaGerencial = Resultado.Item("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not (Resultado.Item("Ds_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .DsTipoEventoFolhaDePagamento = Resultado.Item("Ds_TipoEventoFolhaDePagamento")
                    Else
                        .DsTipoEventoFolhaDePagamento = String.Empty
                    End If

                    ' A NULL checksum becomes 0, so a caller cannot tell a stored zero from a
                    ' missing value.
                    If Not (Resultado.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Resultado.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaEventoFolhaDePagamentoBO.Add(EventoFolhaDePagamento)
            End While
        Catch ex As Exception
            ' Any failure, including the permission exception, propagates to the caller, and the
            ' Finally block still runs first.
            Throw ex
        Finally
            ' Runs whether the query succeeded or not, so the connection opened above is released
            ' on every path.
            BDados.FecharConexao()
            ' Resultado stays Nothing when the failure happened before the DAL returned a reader,
            ' such as a denied permission, so the check avoids calling Close on Nothing.
            If Not Resultado Is Nothing Then
                Resultado.Close()
            End If
        End Try
        ' Reached only when no exception occurred; the list holds one BO per row, in the order the
        ' reader returned them.
        Return ListaEventoFolhaDePagamentoBO
    End Function
    ''' <summary>
    ''' Rotina de consulta que retorna um Objeto do tipo EventoFolhaDePagamentoBO, passando como parâmetro todas as chaves código
    ''' </summary>
    ''' <param name="CdEventoFolhaDePagamento">Código do argumento de pesquisa(PK);</param> 
    Public Function Obter(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As EventoFolhaDePagamentoBO
        '<<--Validação das chaves primárias EventoFolhaDePagamentoBO
        If CdEventoFolhaDePagamento = 0 And CdPessoaUsuaria = 0 Then
            ' Thrown only when both keys are zero; one nonzero key is enough to query, for example
            ' (5, 0) or (0, 12) both pass. The keys are ByRef but never reassigned.
            Throw New Exception("Erro na consulta da EventoFolhaDePagamento, não foi informado o código para pesquisa")
        End If
        ' Same DAL pattern as Consultar, but _obter queries by key instead of by filters.
        Dim EventoFolhaDePagamentoDAL As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL()
        Dim Resultado As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamento As EventoFolhaDePagamentoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The connection was opened above and the permission check passed, so the DAL runs on
            ' the open connection.
            Resultado = EventoFolhaDePagamentoDAL._obter(BDados, CdEventoFolhaDePagamento, CdPessoaUsuaria)
            ' Only the first row is read; any further rows are ignored, and when no row matches,
            ' EventoFolhaDePagamento stays Nothing and the method returns Nothing.
            If (Resultado.Read()) Then
                ' The BO is bound to the same BancoDeDados, as in Consultar.
                EventoFolhaDePagamento = New EventoFolhaDePagamentoBO(BDados)
                With EventoFolhaDePagamento
                    ' Same DBNull-to-default mapping as in Consultar, applied to the single row.
                    If Not (Resultado.Item("Cd_ContaGerencial") Is DBNull.Value) Then
                        .CdContaGerencial = Resultado.Item("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not (Resultado.Item("Cd_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .CdEventoFolhaDePagamento = Resultado.Item("Cd_EventoFolhaDePagamento")
                    Else
                        .CdEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Resultado.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (Resultado.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Resultado.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (Resultado.Item("Nm_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .NmEventoFolhaDePagamento = Resultado.Item("Nm_EventoFolhaDePagamento")
                    Else
                        .NmEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .NoTipoEventoFolhaDePagamento = Resultado.Item("No_TipoEventoFolhaDePagamento")
                    Else
                        .NoTipoEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Nm_ContaGerencial") Is DBNull.Value) Then
                        .NmContaGerencial = Resultado.Item("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not (Resultado.Item("Ds_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .DsTipoEventoFolhaDePagamento = Resultado.Item("Ds_TipoEventoFolhaDePagamento")
                    Else
                        .DsTipoEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Resultado.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on success and on failure, then the reader if one was
            ' returned.
            BDados.FecharConexao()
            If Not Resultado Is Nothing Then
                Resultado.Close()
            End If
        End Try
        ' Returns Nothing when no row matched; callers must test for it before using the result.
        Return EventoFolhaDePagamento
    End Function

    ''' <summary>
    ''' Rotina de consulta que retorna uma lista de Objetos do tipo EventoFolhaDePagamentoBO, usando a conexão já aberta
    ''' </summary>
    ''' <param name="CdEventoFolhaDePagamento">Código do argumento de pesquisa(PK);</param> 
    Friend Function _consultar(Optional ByVal CdContaGerencial As Integer = 0, _
                       Optional ByVal CdEventoFolhaDePagamento As Integer = 0, _
                       Optional ByVal CdPessoaUsuaria As Integer = 0, _
                       Optional ByVal NmEventoFolhaDePagamento As String = "", _
                        Optional ByVal NoTipoEventoFolhaDePagamento As Integer = 0) As List(Of EventoFolhaDePagamentoBO)

        ' Unlike Consultar, this variant never opens or closes BDados, so the caller must already
        ' have the connection open and remains responsible for closing it.
        Dim EventoFolhaDePagamentoDAL As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL()
        Dim Resultado As System.Data.Common.DbDataReader = Nothing
        Dim ListaEventoFolhaDePagamentoBO As New List(Of EventoFolhaDePagamentoBO)
        Try
            ' The permission check still runs and loads the user over the caller's already-open
            ' connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Same filters and defaults as Consultar, forwarded to the DAL unchanged.
            Resultado = EventoFolhaDePagamentoDAL._consultar(BDados, CdContaGerencial, CdEventoFolhaDePagamento, CdPessoaUsuaria, NmEventoFolhaDePagamento, NoTipoEventoFolhaDePagamento)
            ' One BO per row; an empty result gives an empty list.
            While (Resultado.Read())
                Dim EventoFolhaDePagamento As New EventoFolhaDePagamentoBO(BDados)
                With EventoFolhaDePagamento
                    ' Same DBNull-to-default mapping as in Consultar.
                    If Not (Resultado.Item("Cd_ContaGerencial") Is DBNull.Value) Then
                        .CdContaGerencial = Resultado.Item("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not (Resultado.Item("Cd_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .CdEventoFolhaDePagamento = Resultado.Item("Cd_EventoFolhaDePagamento")
                    Else
                        .CdEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Resultado.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (Resultado.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Resultado.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (Resultado.Item("Nm_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .NmEventoFolhaDePagamento = Resultado.Item("Nm_EventoFolhaDePagamento")
                    Else
                        .NmEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .NoTipoEventoFolhaDePagamento = Resultado.Item("No_TipoEventoFolhaDePagamento")
                    Else
                        .NoTipoEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Nm_ContaGerencial") Is DBNull.Value) Then
                        .NmContaGerencial = Resultado.Item("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not (Resultado.Item("Ds_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .DsTipoEventoFolhaDePagamento = Resultado.Item("Ds_TipoEventoFolhaDePagamento")
                    Else
                        .DsTipoEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Resultado.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                ListaEventoFolhaDePagamentoBO.Add(EventoFolhaDePagamento)
            End While
        Catch ex As Exception
            ' The exception reaches the caller, who still owns the open connection and must close
            ' it.
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller's next
            ' step.
            If Not Resultado Is Nothing Then
                Resultado.Close()
            End If
        End Try
        ' Each BO in the list shares the caller's BancoDeDados.
        Return ListaEventoFolhaDePagamentoBO
    End Function
    ''' <summary>
    ''' Rotina de consulta que retorna um Objeto do tipo EventoFolhaDePagamentoBO, usando a conexão já aberta e todas as chaves código
    ''' </summary>
    ''' <param name="CdEventoFolhaDePagamento">Código do argumento de pesquisa(PK);</param> 
    Friend Function _obter(ByRef CdEventoFolhaDePagamento As Integer, ByRef CdPessoaUsuaria As Integer) As EventoFolhaDePagamentoBO
        '<<--Validação das chaves primárias EventoFolhaDePagamentoBO
        If CdEventoFolhaDePagamento = 0 And CdPessoaUsuaria = 0 Then
            ' Same key rule as Obter: only (0, 0) is rejected.
            Throw New Exception("Erro na consulta da EventoFolhaDePagamento, não foi informado o código para pesquisa")
        End If
        ' Connection handling is left to the caller, as in _consultar.
        Dim EventoFolhaDePagamentoDAL As IEventoFolhaDePagamentoDAL = FabricaDeDados.FabricarEventoFolhaDePagamentoDAL()
        Dim Resultado As System.Data.Common.DbDataReader = Nothing
        Dim EventoFolhaDePagamento As EventoFolhaDePagamentoBO = Nothing

        Try
            ' Runs over the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The DAL reads on the connection the caller already opened.
            Resultado = EventoFolhaDePagamentoDAL._obter(BDados, CdEventoFolhaDePagamento, CdPessoaUsuaria)
            ' First row only; no row leaves the result as Nothing.
            If (Resultado.Read()) Then
                EventoFolhaDePagamento = New EventoFolhaDePagamentoBO(BDados)
                With EventoFolhaDePagamento
                    ' Same DBNull-to-default mapping as in Obter.
                    If Not (Resultado.Item("Cd_ContaGerencial") Is DBNull.Value) Then
                        .CdContaGerencial = Resultado.Item("Cd_ContaGerencial")
                    Else
                        .CdContaGerencial = 0
                    End If

                    If Not (Resultado.Item("Cd_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .CdEventoFolhaDePagamento = Resultado.Item("Cd_EventoFolhaDePagamento")
                    Else
                        .CdEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Cd_PessoaUsuaria") Is DBNull.Value) Then
                        .CdPessoaUsuaria = Resultado.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If Not (Resultado.Item("Ic_Sincronizado") Is DBNull.Value) Then
                        .IcSincronizado = Resultado.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If

                    If Not (Resultado.Item("Nm_EventoFolhaDePagamento") Is DBNull.Value) Then
                        .NmEventoFolhaDePagamento = Resultado.Item("Nm_EventoFolhaDePagamento")
                    Else
                        .NmEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .NoTipoEventoFolhaDePagamento = Resultado.Item("No_TipoEventoFolhaDePagamento")
                    Else
                        .NoTipoEventoFolhaDePagamento = 0
                    End If

                    If Not (Resultado.Item("Nm_ContaGerencial") Is DBNull.Value) Then
                        .NmContaGerencial = Resultado.Item("Nm_ContaGerencial")
                    Else
                        .NmContaGerencial = String.Empty
                    End If

                    If Not (Resultado.Item("Ds_TipoEventoFolhaDePagamento") Is DBNull.Value) Then
                        .DsTipoEventoFolhaDePagamento = Resultado.Item("Ds_TipoEventoFolhaDePagamento")
                    Else
                        .DsTipoEventoFolhaDePagamento = String.Empty
                    End If

                    If Not (Resultado.Item("No_CheckSum") Is DBNull.Value) Then
                        .NoCheckSum = Resultado.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If


                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader and leaves the connection open for the caller.
            If Not Resultado Is Nothing Then
                Resultado.Close()
            End If
        End Try
        ' Nothing when no row matched the keys.
        Return EventoFolhaDePagamento
    End Function
#End Region

#Region "Salvar"
    ''' <summary>
    ''' Rotina de salvar que recebe como parâmetro uma lista de objetos EventoFolhaDePagamentoBO
    ''' </summary>
    ''' <param name="EventoFolhaDePagamentoBO">Lista de objetos do escopo da aplicação do tipo EventoFolhaDePagamentoBO;</param>
    Public Sub Salvar(ByRef EventoFolhaDePagamentoBO As List(Of EventoFolhaDePagamentoBO))
        ' The permission check and the save run on separate connection openings: the first one
        ' serves only to load the user.
        Try
            BDados.AbrirConexao()
            ' The exception text speaks of saving, but the permission asked for is "Alterar".
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Closed before the scope begins, so the connection can be opened again inside the
            ' TransactionScope below, where System.Transactions providers that support it enlist
            ' it in the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction independent of any ambient one; if an exception
            ' leaves the block before Complete, disposing the scope rolls back every item already
            ' saved in this loop.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' Opened inside the scope so every _salvar below runs within this transaction.
                BDados.AbrirConexao()
                For Each EventoFolhaDePagamento As EventoFolhaDePagamentoBO In EventoFolhaDePagamentoBO
                    ' Only BOs whose FoiAtualizado returns True are written; untouched items are
                    ' skipped, and an empty list or a list with no changes completes the scope
                    ' without writing anything.
                    If (EventoFolhaDePagamento.FoiAtualizado()) Then
                        ' Rebinds each BO to this instance's connection, which matters for BOs
                        ' created by another BP or loaded over a different BancoDeDados.
                        EventoFolhaDePagamento.DefinirBDados(BDados)
                        EventoFolhaDePagamento._salvar()
                    End If
                Next
                ' Marks the transaction to commit when the scope is disposed; without this line
                ' every save in the loop would roll back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Releases the connection opened inside the scope, on success and on failure alike.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Rotina de salvar que recebe como parâmetro um objeto EventoFolhaDePagamentoBO
    ''' </summary>
    ''' <param name="EventoFolhaDePagamentoBO">Objeto do escopo da aplicação do tipo EventoFolhaDePagamentoBO;</param>	
    Public Sub Salvar(ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' The single-object save also gets its own transaction, so work that _salvar performs
            ' in several statements commits or rolls back together.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO must use the connection opened inside the scope, or its writes would fall
                ' outside the transaction.
                EventoFolhaDePagamentoBO.DefinirBDados(BDados)
                EventoFolhaDePagamentoBO._salvar()
                ' Without Complete, disposing the scope rolls the save back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Incluir Novo"
    ''' <summary>
    ''' Creates an empty BO for the caller to fill in; nothing is written to the database.
    ''' </summary>
    Public Function Novo() As EventoFolhaDePagamentoBO
        Try
            ' Opened only so the permission check can load the user.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The new BO holds a reference to this BancoDeDados, which the Finally block closes;
            ' later work on the BO relies on Incluir, Alterar or Salvar reopening the connection
            ' and rebinding it.
            Dim EventoFolhaDePagamentoBO As New EventoFolhaDePagamentoBO(BDados)
            Return EventoFolhaDePagamentoBO
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the return value has been computed, so the caller receives the BO with
            ' the connection already closed.
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Incluir"
    ''' <summary>
    ''' Rotina de Incluir que retorna um inteiro, passando como parâmetro um objeto da regra de negócio EventoFolhaDePagamentoBO 
    ''' </summary>
    ''' <param name="EventoFolhaDePagamento">Objeto de Valor do tipo EventoFolhaDePagamentoBO com as propriedades para Inclusão sem a chave primária</param>
    Public Function Incluir(ByRef EventoFolhaDePagamento As EventoFolhaDePagamentoBO) As Integer
        ' Unlike Salvar and Excluir, insertion runs without a TransactionScope, on the same
        ' connection opening used for the permission check.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this instance's open connection before the insert.
            EventoFolhaDePagamento.DefinirBDados(BDados)
            ' The integer returned by the BO's _incluir is passed straight to the caller; the
            ' connection is closed in Finally only after this value has been obtained.
            Return EventoFolhaDePagamento._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection whether the insert succeeded or failed.
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region "Alterar"
    ''' <summary>
    ''' Rotina de Alterar que recebe um objeto da regra de negócio EventoFolhaDePagamentoBO 
    ''' </summary>
    ''' <param name="EventoFolhaDePagamento">Objeto de Valor do tipo EventoFolhaDePagamentoBO com as propriedades para alteração</param>
    Public Sub Alterar(ByRef EventoFolhaDePagamento As EventoFolhaDePagamentoBO)
        ' Like Incluir, the update runs without a TransactionScope, on the connection opened for
        ' the permission check.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO is rebound so its _alterar uses the connection opened here.
            EventoFolhaDePagamento.DefinirBDados(BDados)
            EventoFolhaDePagamento._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection on both success and failure.
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Excluir"
    ''' <summary>
    ''' Rotina de Excluir que recebe uma lista de objetos da regra de negócio EventoFolhaDePagamentoBO
    ''' </summary>
    ''' <param name="EventoFolhaDePagamentoBO">Lista de objetos da regra de negócio EventoFolhaDePagamentoBO a serem excluídos.</param>
    Public Sub Excluir(ByRef EventoFolhaDePagamentoBO As List(Of EventoFolhaDePagamentoBO), Optional ByVal IcSincronizando As Boolean = False)
        ' Same sequence as the list Salvar: permission check, close, then reopen inside a new
        ' transaction. The IcSincronizando argument is accepted but not read here.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so the deletion connection can be opened inside the TransactionScope.
            BDados.FecharConexao()
            ' RequiresNew gives the batch its own transaction; an exception on any item rolls back
            ' the deletions already done in this loop.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Every item in the list is deleted, without a FoiAtualizado filter; an empty list
                ' completes the scope without deleting anything.
                For Each EventoFolhaDePagamento As EventoFolhaDePagamentoBO In EventoFolhaDePagamentoBO
                    EventoFolhaDePagamento.DefinirBDados(BDados)
                    EventoFolhaDePagamento._excluir()
                Next
                ' Commits all deletions together when the scope is disposed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Releases the connection on every path.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Rotina de Excluir que recebe um objeto da regra de negócio EventoFolhaDePagamentoBO
    ''' </summary>
    ''' <param name="EventoFolhaDePagamentoBO">Objeto da regra de negócio EventoFolhaDePagamentoBO a ser excluído.</param>
    Public Sub Excluir(ByRef EventoFolhaDePagamentoBO As EventoFolhaDePagamentoBO, Optional ByVal IcSincronizando As Boolean = False)
        ' Same flow as the list version, for a single BO; IcSincronizando is not read here either.
        Try

            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Closed so the delete connection can be opened inside the transaction.
            BDados.FecharConexao()
            ' A new transaction wraps the single delete, so it rolls back if _excluir throws.
            Using scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Rebinds the BO to the connection opened inside the scope.
                EventoFolhaDePagamentoBO.DefinirBDados(BDados)
                EventoFolhaDePagamentoBO._excluir()
                ' Without Complete, the deletion would roll back when the scope is disposed.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region "Acesso permitido"
    ''' <summary>
    ''' Maps an operation name to a permission result; callers pass only "Consultar", "Incluir",
    ''' "Alterar" and "Excluir", each of which returns True here.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False

        ' Resolves the user over BDados, which is why every caller opens the connection before
        ' asking for permission; the result is not used in the decision below.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The match is on exact strings, so a caller passing a new or misspelled name such as
        ' "consultar" lands in Case Else.
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
                Exit Select
            Case "Incluir"
                Retorno = True
                Exit Select
            Case "Alterar"
                Retorno = True
                Exit Select
            Case "Excluir"
                Retorno = True
                Exit Select
            Case "Imprimir"
                Retorno = True
                Exit Select
            ' Any unrecognized name throws instead of returning False, so the caller's own "não
            ' tem permissão" branch is not what reports it.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function
#End Region

End Class
