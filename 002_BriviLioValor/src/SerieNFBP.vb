' Business-process layer for SerieNFBO records. Each public method opens the connection held in
' BDados and asks _acessoPermitido about the named operation. It then either reads rows through
' the ISerieNFDAL built by FabricaDeDados and maps them into SerieNFBO objects, or gives SerieNFBO
' objects the same BDados and calls their own _salvar, _incluir, _alterar or _excluir. Finally
' blocks close the connection on success and on exception. Salvar and Excluir run their writes
' inside a new TransactionScope, so a batch commits as a whole. The Friend _consultar and _obter
' never open or close the connection, so their caller must already hold it open, usually through a
' BancoDeDados shared by the Friend constructor.
Imports System.Data.Common
Imports System.Transactions

Public Class SerieNFBP
    ''' <summary>
    ''' Connection wrapper handed to every SerieNFBO this class builds or writes, so their DAL work
    ''' runs on the connection this class opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User whose identity is passed, together with BDados, to Contexto._obterUsuario on every
    ''' permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Event AndamentoSerieNF(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be created with a module (public constructor) or with
    ''' an existing BancoDeDados (Friend constructor).
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe SerieNFBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados of its own for the chosen module, always with an empty string as the
    ''' second argument.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Only the listed module values assign _BDados; any other value leaves it Nothing, and the
        ' first later call that touches BDados fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Academico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Academico, "")
            Case Comum.Enumerador.ModuloSistema.CRM
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CRM, "")
            Case Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Comum.Enumerador.ModuloSistema.WMS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WMS, "")
            Case Comum.Enumerador.ModuloSistema.SuporteTecnico
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SuporteTecnico, "")

            Case Comum.Enumerador.ModuloSistema.Estoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Estoque, "")
            Case Comum.Enumerador.ModuloSistema.NotaFiscal
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NotaFiscal, "")
            Case Comum.Enumerador.ModuloSistema.VendasVarejo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VendasVarejo, "")
            Case Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Comum.Enumerador.ModuloSistema.POS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.POS, "")
            Case Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance works on the same connection
    ''' and transaction as the caller; this is what makes the Friend _consultar and _obter usable
    ''' without opening a connection.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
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
    ''' Returns every row the DAL's _consultar yields for the given filters, one SerieNFBO per row,
    ''' with both filters defaulting to 0 when omitted.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSerie As Byte = 0) As List(Of SerieNFBO)
        Dim dalSerieNF As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL
        Dim DR As DbDataReader = Nothing
        Dim listaSerieNF As New List(Of SerieNFBO)

        Try
            ' The connection is opened before the permission check because _acessoPermitido hands
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays tied to the open connection, so all rows are mapped before the
            ' Finally block runs.
            DR = dalSerieNF._consultar(BDados, CdPessoaUsuaria, CdSerie)
            While DR.Read
                ' Each row gets its own SerieNFBO bound to this BDados, so a later Salvar or
                ' Excluir on it uses the same connection wrapper.
                Dim SerieNFBO As New SerieNFBO(BDados)
                With SerieNFBO
                    ' A DBNull column becomes 0, False or String.Empty; otherwise the Object value
                    ' is converted at run time, so a column whose type does not fit the property
                    ' raises an InvalidCastException that leaves through the Catch.
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DR.Item("Cd_Serie") IsNot DBNull.Value Then .CdSerie = DR.Item("Cd_Serie") Else .CdSerie = 0
                    If DR.Item("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then .IcObrigatorioDigPessoa = DR.Item("Ic_ObrigatorioDigPessoa") Else .IcObrigatorioDigPessoa = False
                    If DR.Item("Ic_PermitirCompra") IsNot DBNull.Value Then .IcPermitirCompra = DR.Item("Ic_PermitirCompra") Else .IcPermitirCompra = False
                    If DR.Item("Ic_PermitirDevolucoes") IsNot DBNull.Value Then .IcPermitirDevolucoes = DR.Item("Ic_PermitirDevolucoes") Else .IcPermitirDevolucoes = False
                    If DR.Item("Ic_PermitirOutrasSaidas") IsNot DBNull.Value Then .IcPermitirOutrasSaidas = DR.Item("Ic_PermitirOutrasSaidas") Else .IcPermitirOutrasSaidas = False
                    If DR.Item("Ic_PermitirVenda") IsNot DBNull.Value Then .IcPermitirVenda = DR.Item("Ic_PermitirVenda") Else .IcPermitirVenda = False
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DR.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If DR.Item("Ic_Utilizado") IsNot DBNull.Value Then .IcUtilizado = DR.Item("Ic_Utilizado") Else .IcUtilizado = False
                    If DR.Item("Nm_Serie") IsNot DBNull.Value Then .NmSerie = DR.Item("Nm_Serie") Else .NmSerie = String.Empty
                    If DR.Item("Tp_Emissao") IsNot DBNull.Value Then .TpEmissao = DR.Item("Tp_Emissao") Else .TpEmissao = 0
                    If DR.Item("Tp_Numeracao") IsNot DBNull.Value Then .TpNumeracao = DR.Item("Tp_Numeracao") Else .TpNumeracao = 0
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                listaSerieNF.Add(SerieNFBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on every exception, including a failed permission check, so the
            ' connection opened above is always released.
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        ' With no matching rows the list comes back empty, never Nothing.
        Return listaSerieNF
    End Function


    ''' <summary>
    ''' Reads one record by its two-part key and returns Nothing when the DAL finds no row.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As System.Int32, ByRef CdSerie As System.Byte) As SerieNFBO
        ' For Int32 and Byte, Nothing is 0, and And evaluates both sides, so the call is refused
        ' only when both keys are 0; for example (0, 3) passes and (0, 0) throws before any
        ' connection is opened.
        If CdPessoaUsuaria = Nothing And CdSerie = Nothing Then
            Throw New Exception("Erro na consulta da SerieNF, não foi informado o código para pesquisa")
        End If
        Dim dalSerieNF As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL
        Dim DR As DbDataReader = Nothing
        Dim SerieNFBO As SerieNFBO = Nothing

        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = dalSerieNF._obter(BDados, CdPessoaUsuaria, CdSerie)
            ' Only the first row is mapped; any further rows from the reader are ignored.
            If DR.Read Then
                SerieNFBO = New SerieNFBO(BDados)
                With SerieNFBO
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DR.Item("Cd_Serie") IsNot DBNull.Value Then .CdSerie = DR.Item("Cd_Serie") Else .CdSerie = 0
                    If DR.Item("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then .IcObrigatorioDigPessoa = DR.Item("Ic_ObrigatorioDigPessoa") Else .IcObrigatorioDigPessoa = False
                    If DR.Item("Ic_PermitirCompra") IsNot DBNull.Value Then .IcPermitirCompra = DR.Item("Ic_PermitirCompra") Else .IcPermitirCompra = False
                    If DR.Item("Ic_PermitirDevolucoes") IsNot DBNull.Value Then .IcPermitirDevolucoes = DR.Item("Ic_PermitirDevolucoes") Else .IcPermitirDevolucoes = False
                    If DR.Item("Ic_PermitirOutrasSaidas") IsNot DBNull.Value Then .IcPermitirOutrasSaidas = DR.Item("Ic_PermitirOutrasSaidas") Else .IcPermitirOutrasSaidas = False
                    If DR.Item("Ic_PermitirVenda") IsNot DBNull.Value Then .IcPermitirVenda = DR.Item("Ic_PermitirVenda") Else .IcPermitirVenda = False
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DR.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If DR.Item("Ic_Utilizado") IsNot DBNull.Value Then .IcUtilizado = DR.Item("Ic_Utilizado") Else .IcUtilizado = False
                    If DR.Item("Nm_Serie") IsNot DBNull.Value Then .NmSerie = DR.Item("Nm_Serie") Else .NmSerie = String.Empty
                    If DR.Item("Tp_Emissao") IsNot DBNull.Value Then .TpEmissao = DR.Item("Tp_Emissao") Else .TpEmissao = 0
                    If DR.Item("Tp_Numeracao") IsNot DBNull.Value Then .TpNumeracao = DR.Item("Tp_Numeracao") Else .TpNumeracao = 0
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return SerieNFBO
    End Function


    ' Rotinas para uso interno do VALOR, não devem ser usadas pelos módulos cliente!
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal CdSerie As Byte = 0) As List(Of SerieNFBO)
        ' Same mapping as Consultar, but it neither opens nor closes BDados, so the caller must
        ' have the connection open, for example inside its own transaction.
        Dim dalSerieNF As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL
        Dim DR As DbDataReader = Nothing
        Dim listaSerieNF As New List(Of SerieNFBO)

        Try
            ' The permission lookup also runs on the caller's already open connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            DR = dalSerieNF._consultar(BDados, CdPessoaUsuaria, CdSerie)
            While DR.Read
                Dim SerieNFBO As New SerieNFBO(BDados)
                With SerieNFBO
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DR.Item("Cd_Serie") IsNot DBNull.Value Then .CdSerie = DR.Item("Cd_Serie") Else .CdSerie = 0
                    If DR.Item("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then .IcObrigatorioDigPessoa = DR.Item("Ic_ObrigatorioDigPessoa") Else .IcObrigatorioDigPessoa = False
                    If DR.Item("Ic_PermitirCompra") IsNot DBNull.Value Then .IcPermitirCompra = DR.Item("Ic_PermitirCompra") Else .IcPermitirCompra = False
                    If DR.Item("Ic_PermitirDevolucoes") IsNot DBNull.Value Then .IcPermitirDevolucoes = DR.Item("Ic_PermitirDevolucoes") Else .IcPermitirDevolucoes = False
                    If DR.Item("Ic_PermitirOutrasSaidas") IsNot DBNull.Value Then .IcPermitirOutrasSaidas = DR.Item("Ic_PermitirOutrasSaidas") Else .IcPermitirOutrasSaidas = False
                    If DR.Item("Ic_PermitirVenda") IsNot DBNull.Value Then .IcPermitirVenda = DR.Item("Ic_PermitirVenda") Else .IcPermitirVenda = False
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DR.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If DR.Item("Ic_Utilizado") IsNot DBNull.Value Then .IcUtilizado = DR.Item("Ic_Utilizado") Else .IcUtilizado = False
                    If DR.Item("Nm_Serie") IsNot DBNull.Value Then .NmSerie = DR.Item("Nm_Serie") Else .NmSerie = String.Empty
                    If DR.Item("Tp_Emissao") IsNot DBNull.Value Then .TpEmissao = DR.Item("Tp_Emissao") Else .TpEmissao = 0
                    If DR.Item("Tp_Numeracao") IsNot DBNull.Value Then .TpNumeracao = DR.Item("Tp_Numeracao") Else .TpNumeracao = 0
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
                listaSerieNF.Add(SerieNFBO)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller.
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return listaSerieNF
    End Function

    ''' <summary>
    ''' Same key rule and mapping as Obter, but it relies on the caller's open connection and leaves
    ''' it open afterwards.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As System.Int32, ByRef CdSerie As System.Byte) As SerieNFBO
        If CdPessoaUsuaria = Nothing And CdSerie = Nothing Then
            Throw New Exception("Erro na consulta da SerieNF, não foi informado o código para pesquisa")
        End If
        Dim dalSerieNF As ISerieNFDAL = FabricaDeDados.FabricarSerieNFDAL
        Dim DR As DbDataReader = Nothing
        Dim SerieNFBO As SerieNFBO = Nothing

        Try
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Returns Nothing to the caller when no row is read.
            DR = dalSerieNF._obter(BDados, CdPessoaUsuaria, CdSerie)
            If DR.Read Then
                SerieNFBO = New SerieNFBO(BDados)
                With SerieNFBO
                    If DR.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DR.Item("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DR.Item("Cd_Serie") IsNot DBNull.Value Then .CdSerie = DR.Item("Cd_Serie") Else .CdSerie = 0
                    If DR.Item("Ic_ObrigatorioDigPessoa") IsNot DBNull.Value Then .IcObrigatorioDigPessoa = DR.Item("Ic_ObrigatorioDigPessoa") Else .IcObrigatorioDigPessoa = False
                    If DR.Item("Ic_PermitirCompra") IsNot DBNull.Value Then .IcPermitirCompra = DR.Item("Ic_PermitirCompra") Else .IcPermitirCompra = False
                    If DR.Item("Ic_PermitirDevolucoes") IsNot DBNull.Value Then .IcPermitirDevolucoes = DR.Item("Ic_PermitirDevolucoes") Else .IcPermitirDevolucoes = False
                    If DR.Item("Ic_PermitirOutrasSaidas") IsNot DBNull.Value Then .IcPermitirOutrasSaidas = DR.Item("Ic_PermitirOutrasSaidas") Else .IcPermitirOutrasSaidas = False
                    If DR.Item("Ic_PermitirVenda") IsNot DBNull.Value Then .IcPermitirVenda = DR.Item("Ic_PermitirVenda") Else .IcPermitirVenda = False
                    If DR.Item("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DR.Item("Ic_Sincronizado") Else .IcSincronizado = False
                    If DR.Item("Ic_Utilizado") IsNot DBNull.Value Then .IcUtilizado = DR.Item("Ic_Utilizado") Else .IcUtilizado = False
                    If DR.Item("Nm_Serie") IsNot DBNull.Value Then .NmSerie = DR.Item("Nm_Serie") Else .NmSerie = String.Empty
                    If DR.Item("Tp_Emissao") IsNot DBNull.Value Then .TpEmissao = DR.Item("Tp_Emissao") Else .TpEmissao = 0
                    If DR.Item("Tp_Numeracao") IsNot DBNull.Value Then .TpNumeracao = DR.Item("Tp_Numeracao") Else .TpNumeracao = 0
                    If DR.Item("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DR.Item("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If DR IsNot Nothing Then DR.Close()
        End Try
        Return SerieNFBO
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction, writing only the items whose FoiAtualizado is True; an
    ''' empty list, or one with no changed items, completes the scope without writing anything.
    ''' </summary>
    Public Sub Salvar(ByRef SerieNFBO As List(Of SerieNFBO))
        Try
            ' The permission check runs on a short-lived connection that is closed before the
            ' transaction starts, so the check is not part of the transaction.
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts an independent transaction even if the caller already has an
            ' ambient one, so this batch commits or rolls back by itself.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened after the scope exists so that it can enlist in the
                ' scope's transaction.
                BDados.AbrirConexao()
                For Each objeto In SerieNFBO
                    If objeto.FoiAtualizado Then
                        ' Rebinds each item to this instance's BDados so its _salvar runs on the
                        ' connection enlisted above, whatever wrapper it was created with.
                        objeto.DefinirBDados(BDados)
                        objeto._salvar()
                    End If
                Next
                ' Reached only after every item has been saved; if any _salvar throws, the scope
                ' is disposed without Complete and all writes in the batch are rolled back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item version: the item is saved whatever its FoiAtualizado value, in its own
    ''' RequiresNew transaction.
    ''' </summary>
    Public Sub Salvar(ByRef SerieNFBO As SerieNFBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SerieNFBO.DefinirBDados(BDados)
                SerieNFBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty SerieNFBO bound to BDados after an "Alterar" permission check; the
    ''' connection is closed before the caller receives it.
    ''' </summary>
    Public Function Novo() As SerieNFBO
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New SerieNFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record and returns the Integer given back by the item's _incluir; unlike Salvar,
    ''' no TransactionScope is created here.
    ''' </summary>
    Public Function Incluir(ByRef SerieNF As SerieNFBO) As Integer
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' The item must use this BDados, because that is the connection opened above.
            SerieNF.DefinirBDados(BDados)
            Return SerieNF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record on the connection opened here, again without a TransactionScope of its
    ''' own.
    ''' </summary>
    Public Sub Alterar(ByRef SerieNF As SerieNFBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            SerieNF.DefinirBDados(BDados)
            SerieNF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list, whether changed or not, in one RequiresNew transaction; a
    ''' failure on any item rolls back the deletes already done.
    ''' </summary>
    Public Sub Excluir(ByRef SerieNFBO As List(Of SerieNFBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' The connection used for the check is closed so that the one opened inside the scope
            ' can enlist in the new transaction.
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each objeto In SerieNFBO
                    objeto.DefinirBDados(BDados)
                    objeto._excluir()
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
    ''' Single-item delete under the same permission, enlistment and rollback rules as the list
    ''' version.
    ''' </summary>
    Public Sub Excluir(ByRef SerieNFBO As SerieNFBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                SerieNFBO.DefinirBDados(BDados)
                SerieNFBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission. Callers pass the exact strings "Consultar",
    ''' "Incluir", "Alterar" or "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim usuarioConectadoVO As UsuarioBO
        Dim icPermissaoAcesso As Boolean = False

        ' Looks up the connected user through the current BDados, which is why every caller has
        ' the connection open before calling here.
        usuarioConectadoVO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        ' Each of the five listed names, including the spelling "Impremir", yields True.
        Select Case dsMetodo
            Case "Consultar"
                icPermissaoAcesso = True
            Case "Incluir"
                icPermissaoAcesso = True
            Case "Alterar"
                icPermissaoAcesso = True
            Case "Excluir"
                icPermissaoAcesso = True
            Case "Impremir"
                icPermissaoAcesso = True
            ' Any other name, including a different capitalization, throws instead of returning
            ' False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo + " procure o suporte técnico"))
        End Select
        Return icPermissaoAcesso
    End Function
End Class
