' Reads and writes FechamentoDiario rows, which hold the cash, fiscal and managerial closing dates
' keyed by CdPessoaUsuaria, over a single BancoDeDados that every method shares. Public methods
' open that connection, run _acessoPermitido, call the IFechamentoDiarioDAL built by
' FabricaDeDados or a FechamentoDiarioBO method, and close the connection in Finally. The Friend
' underscore methods do the same work but never open or close the connection, so a caller that
' already holds it open can chain them. Salvar, Excluir, IncluidoDataFechamentoDiario and AbrirDia
' run their writes inside a RequiresNew TransactionScope, and a fiscal close or reopen also runs
' EstoqueSisTubulacaoBP work inside that same scope.
Imports BriviLio.Valor.Comum


''' <summary>
''' Retorna dados da  tabela FechamentoDiario.
''' </summary>
Public Class FechamentoDiarioBP

#Region "Atributos"

    ''' <summary>
    ''' Instância de BancoDeDados
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Instância de UsuarioVO
    ''' </summary>
    Private _usuarioVO As UsuarioVO

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Construtor sem o módulo do sistema, não permitido.
    ''' </summary>
    Public Sub New()
        ' Every instance must be built with a module or with an existing BancoDeDados, so this
        ' overload exists only to fail at once.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe FechamentoDiarioBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor
    ''' </summary>
    ''' <param name="NoModuloSistema">Enumerador ModuloSistema</param>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        ' Each listed module gets its own BancoDeDados with an empty second argument. Any module
        ' value not listed here leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Enumerador.ModuloSistema.SAT
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAT, "")
            Case Enumerador.ModuloSistema.SAF
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SAF, "")
            Case Enumerador.ModuloSistema.PontoDeVendaSefaz
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoDeVendaSefaz, "")
            Case Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSe, "")
            Case Enumerador.ModuloSistema.SCP
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.SCP, "")
            Case Enumerador.ModuloSistema.PontoVendaFarma
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PontoVendaFarma, "")
            Case Enumerador.ModuloSistema.Licenciamento
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Licenciamento, "")
            Case Enumerador.ModuloSistema.DFe
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.DFe, "")
            Case Enumerador.ModuloSistema.PlanoCota
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.PlanoCota, "")
        End Select
        ' The user object is kept as given, and later calls hand it to Contexto._obterUsuario
        ' during every permission check.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Método utilizado para passar uma conexão de banco de dados já aberta por outro objeto.
    ''' </summary>
    ''' <param name="BDados">Classe de Banco de Dados já aberta</param>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' The BancoDeDados instance is shared with the object that passed it in, so opening or
        ' closing it here also affects that object's connection.
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Armazena os dados do banco de dados
    ''' </summary>
    ''' <value>Objeto BancoDeDados</value>
    ''' <returns>Retorna um objeto BancoDeDados</returns>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            ' Every BO this class creates or saves gets this same instance, through its
            ' constructor or DefinirBDados.
            Return _BDados
        End Get
    End Property

    ''' <summary>
    ''' Armazena os dados do usuário
    ''' </summary>
    ''' <value>Objeto UsuarioVO</value>
    ''' <returns>Retorna um objeto UsuarioVO</returns>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            ' Passed to Contexto._obterUsuario in _acessoPermitido and to the
            ' EstoqueSisTubulacaoBP that _EstoqueSisTubulacaoBP builds.
            Return _usuarioVO
        End Get
    End Property

#End Region

#Region "Métodos"

#Region "Consultar"

    ''' <summary>
    ''' Consulta dados na tabela FechamentoDiario
    ''' </summary>
    ''' <returns>Lista de objetos FechamentoDiarioBO</returns>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtFechamentoCaixa As DateTime = Nothing, Optional ByVal DtFechamentoFiscal As DateTime = Nothing, Optional ByVal DtFechamentoGerencial As DateTime = Nothing) As List(Of FechamentoDiarioBO)

        ' A new DAL instance is made on each call, so no DAL state carries over between queries.
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Dim DadosDoBanco As Common.DbDataReader = Nothing
        Dim FechamentoDiario As New List(Of FechamentoDiarioBO)

        ' Each parameter left out keeps its default value: zero for the integer and the default
        ' DateTime for the three dates. Those values go to the DAL as they stand, and the DAL
        ' decides how they filter the query.
        Try

            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through BDados.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the DAL while the connection is open. It must be read in full
            ' before the Finally block closes the connection.
            DadosDoBanco = FechamentoDiarioDAL._consultar(BDados, CdPessoaUsuaria, DtFechamentoCaixa, DtFechamentoFiscal, DtFechamentoGerencial)

            ' Each row becomes one FechamentoDiarioBO bound to this BDados, so a query with no
            ' matching rows returns an empty list rather than Nothing.
            While (DadosDoBanco.Read)

                Dim _FechamentoDiarioBO = New FechamentoDiarioBO(BDados)
                With _FechamentoDiarioBO

                    ' Every column is tested for DBNull before it is copied. Null codes become 0,
                    ' null dates become Nothing (the default DateTime, not a null date), and a
                    ' null Cd_CgcCpf becomes String.Empty.
                    If (DadosDoBanco("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = DadosDoBanco("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (DadosDoBanco("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value) Then
                        .CdUsuarioUltimaEdicao = DadosDoBanco("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If

                    ' Because a null date is stored as the default DateTime, code that compares
                    ' these dates later (see AbrirDia) treats an unclosed date as earlier than any
                    ' real date.
                    If (DadosDoBanco("Dt_FechamentoCaixa") IsNot DBNull.Value) Then
                        .DtFechamentoCaixa = DadosDoBanco("Dt_FechamentoCaixa")
                    Else
                        .DtFechamentoCaixa = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoFiscal") IsNot DBNull.Value) Then
                        .DtFechamentoFiscal = DadosDoBanco("Dt_FechamentoFiscal")
                    Else
                        .DtFechamentoFiscal = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoGerencial") IsNot DBNull.Value) Then
                        .DtFechamentoGerencial = DadosDoBanco("Dt_FechamentoGerencial")
                    Else
                        .DtFechamentoGerencial = Nothing
                    End If

                    If (DadosDoBanco("Dt_UltimaEdicao") IsNot DBNull.Value) Then
                        .DtUltimaEdicao = DadosDoBanco("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If

                    If (DadosDoBanco("Cd_CgcCpf") IsNot DBNull.Value) Then
                        .CdCgcCpf = DadosDoBanco("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    ' No_CheckSum is copied as read. Nothing in this class recomputes or checks
                    ' it.
                    If (DadosDoBanco("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = DadosDoBanco("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                FechamentoDiario.Add(_FechamentoDiarioBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Cleanup runs on success and on failure alike. The reader is closed only if the DAL
            ' actually returned one.
            BDados.FecharConexao()
            If DadosDoBanco IsNot Nothing Then
                DadosDoBanco.Close()
            End If
        End Try

        ' The list holds every row read, in the order the DAL's reader returned them.
        Return FechamentoDiario

    End Function

#End Region

#Region "Obter"

    ''' <summary>
    ''' Obter dados da tabela FechamentoDiario
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Inteiro com a chave primária, campo  obrigatório</param>
    ''' <returns>Objeto FechamentoDiarioBO</returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer) As FechamentoDiarioBO
        ' On an Integer, comparing with Nothing is the same as comparing with zero, so a code of 0
        ' is rejected before any connection is opened.
        If (CdPessoaUsuaria = Nothing) Then
            Throw New Exception("Erro na consulta da FechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Dim DadosDoBanco As Common.DbDataReader = Nothing
        Dim FechamentoDiario As FechamentoDiarioBO = Nothing

        Try

            ' The connection opens before the permission check for the same reason as in
            ' Consultar.
            BDados.AbrirConexao()
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DadosDoBanco = FechamentoDiarioDAL._obter(BDados, CdPessoaUsuaria)

            ' Only the first row is read. If the key matches nothing, no BO is built and the
            ' function returns Nothing.
            If (DadosDoBanco.Read) Then

                ' The columns are mapped exactly as in Consultar, so a change to one mapping
                ' should be repeated in Consultar, _obter and _consultar.
                Dim _FechamentoDiarioBO = New FechamentoDiarioBO(BDados)
                With _FechamentoDiarioBO

                    If (DadosDoBanco("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = DadosDoBanco("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (DadosDoBanco("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value) Then
                        .CdUsuarioUltimaEdicao = DadosDoBanco("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If

                    If (DadosDoBanco("Dt_FechamentoCaixa") IsNot DBNull.Value) Then
                        .DtFechamentoCaixa = DadosDoBanco("Dt_FechamentoCaixa")
                    Else
                        .DtFechamentoCaixa = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoFiscal") IsNot DBNull.Value) Then
                        .DtFechamentoFiscal = DadosDoBanco("Dt_FechamentoFiscal")
                    Else
                        .DtFechamentoFiscal = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoGerencial") IsNot DBNull.Value) Then
                        .DtFechamentoGerencial = DadosDoBanco("Dt_FechamentoGerencial")
                    Else
                        .DtFechamentoGerencial = Nothing
                    End If

                    If (DadosDoBanco("Dt_UltimaEdicao") IsNot DBNull.Value) Then
                        .DtUltimaEdicao = DadosDoBanco("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If

                    If (DadosDoBanco("Cd_CgcCpf") IsNot DBNull.Value) Then
                        .CdCgcCpf = DadosDoBanco("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If (DadosDoBanco("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = DadosDoBanco("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                FechamentoDiario = _FechamentoDiarioBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If DadosDoBanco IsNot Nothing Then
                DadosDoBanco.Close()
            End If
        End Try

        ' The result is either a BO bound to this BDados or Nothing when no row was found.
        Return FechamentoDiario

    End Function

#Region "Modulo"

    ''' <summary>
    ''' Obter dados da tabela FechamentoDiario
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">Inteiro com a chave primária, campo  obrigatório</param>
    ''' <returns>Objeto FechamentoDiarioBO</returns>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer) As FechamentoDiarioBO
        ' Unlike Obter, this version neither opens nor closes the connection, so the caller
        ' must have BDados open. It copies the same columns as Obter.
        If (CdPessoaUsuaria = Nothing) Then
            ' The key is rejected on zero, the same as in Obter, before the DAL is created.
            Throw New Exception("Erro na consulta da FechamentoDiario, não foi informado o código para pesquisa")
        End If

        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        ' The reader is declared without an initial value. If the permission check throws, it is
        ' still unassigned when the Finally check runs.
        Dim DadosDoBanco As Common.DbDataReader
        Dim FechamentoDiario As FechamentoDiarioBO = Nothing

        Try


            ' The permission check still runs here and reads the user through BDados, which must
            ' already be open.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DadosDoBanco = FechamentoDiarioDAL._obter(BDados, CdPessoaUsuaria)

            If (DadosDoBanco.Read) Then

                Dim _FechamentoDiarioBO = New FechamentoDiarioBO(BDados)
                With _FechamentoDiarioBO

                    If (DadosDoBanco("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = DadosDoBanco("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (DadosDoBanco("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value) Then
                        .CdUsuarioUltimaEdicao = DadosDoBanco("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If

                    If (DadosDoBanco("Dt_FechamentoCaixa") IsNot DBNull.Value) Then
                        .DtFechamentoCaixa = DadosDoBanco("Dt_FechamentoCaixa")
                    Else
                        .DtFechamentoCaixa = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoFiscal") IsNot DBNull.Value) Then
                        .DtFechamentoFiscal = DadosDoBanco("Dt_FechamentoFiscal")
                    Else
                        .DtFechamentoFiscal = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoGerencial") IsNot DBNull.Value) Then
                        .DtFechamentoGerencial = DadosDoBanco("Dt_FechamentoGerencial")
                    Else
                        .DtFechamentoGerencial = Nothing
                    End If

                    If (DadosDoBanco("Dt_UltimaEdicao") IsNot DBNull.Value) Then
                        .DtUltimaEdicao = DadosDoBanco("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If

                    If (DadosDoBanco("Cd_CgcCpf") IsNot DBNull.Value) Then
                        .CdCgcCpf = DadosDoBanco("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If (DadosDoBanco("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = DadosDoBanco("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                FechamentoDiario = _FechamentoDiarioBO

            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here. The connection stays open for the caller that opened
            ' it.
            If DadosDoBanco IsNot Nothing Then
                DadosDoBanco.Close()
            End If
        End Try

        Return FechamentoDiario

    End Function
#End Region

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Salvar dados na tabela FechamentoDiario
    ''' </summary>
    ''' <param name="FechamentoDiarioBO">Lista de objetos FechamentoDiarioBO</param>
    Public Sub Salvar(ByRef FechamentoDiarioBO As List(Of FechamentoDiarioBO))
        ' The permission check runs on its own short-lived connection, opened and closed before
        ' the transaction starts, so that the user lookup does not take part in the write
        ' transaction.
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even if the caller already has an ambient
            ' one, so these saves commit or roll back on their own.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                ' The connection is opened again inside the scope so that it is opened while the
                ' new transaction is ambient and can enlist in it.
                BDados.AbrirConexao()

                For Each item As FechamentoDiarioBO In FechamentoDiarioBO
                    ' Only objects flagged FoiAtualizado are written. Unchanged objects are
                    ' skipped, so an empty list, or one with no changed items, commits nothing.
                    If (item.FoiAtualizado) Then
                        ' Each item is re-bound to this class's BDados before saving, so an object
                        ' built over a different BancoDeDados still saves on this transaction's
                        ' connection.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Complete runs only after every item has saved. If any _salvar throws, the scope
                ' is disposed without Complete and all saves in the loop are rolled back.
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' This Finally runs after the Using block has disposed the scope, and it closes the
            ' connection opened inside the transaction.
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Salvar dados na tabela FechamentoDiario
    ''' </summary>
    ''' <param name="FechamentoDiarioBO">Objeto FechamentoDiarioBO</param>
    Public Sub Salvar(ByRef FechamentoDiarioBO As FechamentoDiarioBO)
        Try

            ' The single-object overload follows the same sequence as the list overload:
            ' permission check on its own connection, then a RequiresNew scope with a fresh open.
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()

            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ' Unlike the list overload, this one saves without checking FoiAtualizado.
                FechamentoDiarioBO.DefinirBDados(BDados)
                FechamentoDiarioBO._salvar()
                Transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Retorna um novo objeto FechamentoDiarioBO
    ''' </summary>
    ''' <returns>Objeto FechamentoDiarioBO</returns>
    Public Function Novo() As FechamentoDiarioBO

        Try
            ' Creating a new object is guarded by the "Alterar" permission, not by "Incluir".
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The BO keeps a reference to BDados, but Finally closes the connection before the
            ' caller receives it. Salvar or Incluir later re-binds the BO and opens the connection
            ' again.
            Return New FechamentoDiarioBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    Public Function Incluir(ByRef FechamentoDiario As FechamentoDiarioBO) As Integer
        Try
            ' Incluir runs without a TransactionScope. The insert happens on the plain open
            ' connection, and the check and the insert share that one connection.
            BDados.AbrirConexao()
            If _acessoPermitido("Incluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            FechamentoDiario.DefinirBDados(BDados)
            ' The Integer returned by the BO's _incluir is passed straight back to the caller.
            Return FechamentoDiario._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Like Incluir, Alterar checks permission and runs the BO's _alterar on one open connection,
    ''' with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef FechamentoDiario As FechamentoDiarioBO)
        Try
            BDados.AbrirConexao()
            If _acessoPermitido("Alterar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Re-binding makes sure the update runs on the connection that was just opened.
            FechamentoDiario.DefinirBDados(BDados)
            FechamentoDiario._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Exclui objetos FechamentoDiarioBO na tabela FechamentoDiario
    ''' </summary>
    ''' <param name="FechamentoDiarioBO">Lista de objetos FechamentoDiarioBO</param>
    Public Sub Excluir(ByRef FechamentoDiarioBO As List(Of FechamentoDiarioBO), Optional ByVal IcSincronizando As Boolean = False)
        ' IcSincronizando is accepted but does not change what this method does.
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' All deletes share one RequiresNew transaction. One failing _excluir rolls back every
            ' delete in the list.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' Unlike Salvar, every item is deleted whatever its FoiAtualizado flag says.
                For Each item As FechamentoDiarioBO In FechamentoDiarioBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next

                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Exclui um objeto FechamentoDiarioBO na tabela FechamentoDiario
    ''' </summary>
    ''' <param name="FechamentoDiarioBO">Objeto FechamentoDiario</param>
    Public Sub Excluir(ByRef FechamentoDiarioBO As FechamentoDiarioBO, Optional ByVal IcSincronizando As Boolean = False)
        Try

            BDados.AbrirConexao()
            If _acessoPermitido("Excluir") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()

            ' The single delete runs inside its own RequiresNew transaction, opened after the
            ' permission check's connection has closed.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                FechamentoDiarioBO.DefinirBDados(BDados)
                FechamentoDiarioBO._excluir()
                Transacao.Complete()

            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' A new EstoqueSisTubulacaoBP is built on each use and given this object's BancoDeDados and
    ''' user, so its work runs on the connection and transaction already open here.
    ''' </summary>
    Private Function _EstoqueSisTubulacaoBP() As EstoqueSisTubulacaoBP
        Return New EstoqueSisTubulacaoBP(BDados, usuarioVO)
    End Function

    ''' <summary>
    ''' Verifica se o Usuário Logado tem permissão
    ''' </summary>
    ''' <param name="dsMetodo">Nome do Método chamado</param>
    ''' <returns>Boolean</returns>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Returns True for "Consultar", "Incluir", "Alterar", "Excluir" and "Imprimir", so the
        ' False branches at the call sites never run. Any other name throws instead of returning
        ' False.
        Dim IcPermitido As Boolean = False
        Dim UsuarioBO As UsuarioBO = Nothing

        ' The user lookup is given BDados, which is why every caller opens the connection before
        ' checking permission.
        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        ' The names are compared exactly, so a caller passing "consultar" in lower case reaches
        ' Case Else under the default Option Compare Binary.
        Select Case dsMetodo
            Case "Consultar"
                IcPermitido = True

            Case "Incluir"
                IcPermitido = True

            Case "Alterar"
                IcPermitido = True

            Case "Excluir"
                IcPermitido = True

            Case "Imprimir"
                IcPermitido = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
        Return IcPermitido
    End Function

    ''' <summary>
    ''' The three ObterDataDoUltimo methods open the connection and hand off to their Friend
    ''' counterparts, with no permission check and no transaction.
    ''' </summary>
    Public Function ObterDataDoUltimoFechamentoGerencial(ByRef CdPessoaUsuaria As Integer) As Date
        Try

            BDados.AbrirConexao()

            ' Returning from inside Try still runs Finally, so the connection closes after the DAL
            ' result has been taken.
            Return _obterDataDoUltimoFechamentoGerencial(CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same open, delegate and close sequence as ObterDataDoUltimoFechamentoGerencial,
    ''' for the fiscal date.
    ''' </summary>
    Public Function ObterDataDoUltimoFechamentoFiscal(ByRef CdPessoaUsuaria As Integer) As Date
        Try

            BDados.AbrirConexao()

            Return _obterDataDoUltimoFechamentoFiscal(CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Follows the same open, delegate and close sequence, for the cash closing date.
    ''' </summary>
    Public Function ObterDataDoUltimoFechamentoCaixa(ByRef CdPessoaUsuaria As Integer) As Date
        Try

            BDados.AbrirConexao()

            Return _obterDataDoUltimoFechamentoCaixa(CdPessoaUsuaria)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Records a closing date for the chosen kinds on the row of CdPessoaUsuaria, inside one
    ''' RequiresNew transaction. There is no permission check on this path.
    ''' </summary>
    Public Function IncluidoDataFechamentoDiario(CdPessoaUsuaria As Integer, DtFechamento As DateTime, IcFechamentoFiscal As Boolean, IcFechamentoGerecial As Boolean, IcFechamentoCaixa As Boolean) As Boolean
        Dim IcRet As Boolean = True
        Try
            ' The connection is opened inside the scope so the record save and the stock update
            ' both enlist in the same transaction and commit or roll back together.
            Using C As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim FechamentoDiario As New FechamentoDiarioBO(BDados)
                With FechamentoDiario

                    ' The key is set before the object's own _consultar runs, so that call sees
                    ' only CdPessoaUsuaria filled in.
                    .CdPessoaUsuaria = CdPessoaUsuaria

                    ._consultar()

                    ' The stock update runs before the fiscal date is set. If it throws, nothing
                    ' has been saved and the scope rolls back.
                    If (IcFechamentoFiscal) Then
                        ' The second argument is 1 when a fiscal date is closed here. AbrirDia
                        ' passes 0 when it reopens one.
                        _EstoqueSisTubulacaoBP._atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(CdPessoaUsuaria, 1)
                        .DtFechamentoFiscal = DtFechamento
                    End If

                    ' Each flag is handled on its own, so any mix of the three dates can be set to
                    ' the same DtFechamento in one call. A flag left False keeps the date loaded
                    ' by _consultar.
                    If IcFechamentoGerecial Then .DtFechamentoGerencial = DtFechamento
                    If IcFechamentoCaixa Then .DtFechamentoCaixa = DtFechamento

                    ' Now is the local machine time, not UTC.
                    .DtUltimaEdicao = Now
                    ._salvar()

                End With

                ' Without Complete, disposing the scope at End Using rolls back both _salvar and
                ' the stock update.
                C.Complete()
            End Using

        Catch ex As Exception
            ' The exception is rethrown right after IcRet is set, so the function either returns
            ' True or throws. Callers never receive False.
            IcRet = False
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return IcRet
    End Function

    ''' <summary>
    ''' Reopens a day by moving each selected closing date back to the day before DtFechamento, but
    ''' only when the stored date is not already earlier. It runs inside one RequiresNew transaction
    ''' with no permission check.
    ''' </summary>
    Public Function AbrirDia(CdPessoaUsuaria As Integer, DtFechamento As DateTime, IcFechamentoFiscal As Boolean, IcFechamentoGerecial As Boolean, IcFechamentoCaixa As Boolean) As Boolean
        Dim IcRet As Boolean = True
        Try
            Using C As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                Dim FechamentoDiario As New FechamentoDiarioBO(BDados)
                With FechamentoDiario

                    .CdPessoaUsuaria = CdPessoaUsuaria

                    ' The stored dates must be loaded first, because each condition below compares
                    ' against them.
                    ._consultar()

                    ' Only the date parts are compared. For example, a stored fiscal date on day
                    ' 10 with DtFechamento on day 8 gives 10 >= 8, so the date becomes day 7. A
                    ' stored day 5 is less than 8 and is left alone. A null fiscal date, loaded as
                    ' the default DateTime, is never reopened.
                    If (.DtFechamentoFiscal.Date >= DtFechamento.Date AndAlso IcFechamentoFiscal) Then
                        ' Stock is recalculated with 0 only when the fiscal date really moves
                        ' back. It runs before the assignment so that a failure leaves the row
                        ' unchanged.
                        _EstoqueSisTubulacaoBP._atualizarCalculoFechamentoDiarioNoEstoqueSisTubulacao(CdPessoaUsuaria, 0)

                        ' AddDays(-1) keeps DtFechamento's time of day, so the stored date takes
                        ' that time rather than midnight.
                        .DtFechamentoFiscal = DtFechamento.AddDays(-1)
                    End If

                    ' The managerial and cash dates follow the same rule as the fiscal date, but
                    ' no stock update is tied to them.
                    If (.DtFechamentoGerencial.Date >= DtFechamento.Date AndAlso IcFechamentoGerecial) Then .DtFechamentoGerencial = DtFechamento.AddDays(-1)
                    If (.DtFechamentoCaixa.Date >= DtFechamento.Date AndAlso IcFechamentoCaixa) Then .DtFechamentoCaixa = DtFechamento.AddDays(-1)

                    .DtUltimaEdicao = Now
                    ._salvar()

                End With

                C.Complete()
            End Using

        Catch ex As Exception
            ' As in IncluidoDataFechamentoDiario, a failure rethrows, so the returned value is
            ' always True.
            IcRet = False
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        Return IcRet
    End Function

    ''' <summary>
    ''' Opens the connection, then the Friend method passes the arguments unchanged to the DAL's
    ''' _movimentoDiarioValidar. There is no permission check and no TransactionScope.
    ''' </summary>
    Public Sub MovimentoDiarioValidar(ByVal CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean)
        Try

            BDados.AbrirConexao()

            _movimentoDiarioValidar(CdPessoaUsuaria, DtInicial, DtFinal, IcRealizarFechamentoFiscal, IcRealizarFechamentoGerencial, IcRealizarFechamentoCaixa)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same open, delegate and close sequence as MovimentoDiarioValidar, ending at the
    ''' DAL's _movimentoDiarioCorrigir.
    ''' </summary>
    Public Sub MovimentoDiarioCorrigir(ByVal CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean)
        Try

            BDados.AbrirConexao()

            _movimentoDiarioCorrigir(CdPessoaUsuaria, DtInicial, DtFinal, IcRealizarFechamentoFiscal, IcRealizarFechamentoGerencial, IcRealizarFechamentoCaixa)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

#Region "Modulo"

    ''' <summary>
    ''' Consulta dados na tabela FechamentoDiario
    ''' </summary>
    ''' <returns>Lista de objetos FechamentoDiarioBO</returns>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = Nothing, Optional ByVal DtFechamentoCaixa As DateTime = Nothing, Optional ByVal DtFechamentoFiscal As DateTime = Nothing, Optional ByVal DtFechamentoGerencial As DateTime = Nothing) As List(Of FechamentoDiarioBO)

        ' Does the same query and column mapping as Consultar, but the caller must already have
        ' BDados open, and only the reader is closed here.
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Dim DadosDoBanco As Common.DbDataReader = Nothing
        Dim FechamentoDiario As New List(Of FechamentoDiarioBO)

        Try

            ' Also reads the user through BDados, which depends on the caller's open connection.
            If _acessoPermitido("Consultar") = False Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            DadosDoBanco = FechamentoDiarioDAL._consultar(BDados, CdPessoaUsuaria, DtFechamentoCaixa, DtFechamentoFiscal, DtFechamentoGerencial)

            While (DadosDoBanco.Read)

                Dim _FechamentoDiarioBO = New FechamentoDiarioBO(BDados)
                With _FechamentoDiarioBO

                    If (DadosDoBanco("Cd_PessoaUsuaria") IsNot DBNull.Value) Then
                        .CdPessoaUsuaria = DadosDoBanco("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If (DadosDoBanco("Cd_UsuarioUltimaEdicao") IsNot DBNull.Value) Then
                        .CdUsuarioUltimaEdicao = DadosDoBanco("Cd_UsuarioUltimaEdicao")
                    Else
                        .CdUsuarioUltimaEdicao = 0
                    End If

                    If (DadosDoBanco("Dt_FechamentoCaixa") IsNot DBNull.Value) Then
                        .DtFechamentoCaixa = DadosDoBanco("Dt_FechamentoCaixa")
                    Else
                        .DtFechamentoCaixa = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoFiscal") IsNot DBNull.Value) Then
                        .DtFechamentoFiscal = DadosDoBanco("Dt_FechamentoFiscal")
                    Else
                        .DtFechamentoFiscal = Nothing
                    End If

                    If (DadosDoBanco("Dt_FechamentoGerencial") IsNot DBNull.Value) Then
                        .DtFechamentoGerencial = DadosDoBanco("Dt_FechamentoGerencial")
                    Else
                        .DtFechamentoGerencial = Nothing
                    End If

                    If (DadosDoBanco("Dt_UltimaEdicao") IsNot DBNull.Value) Then
                        .DtUltimaEdicao = DadosDoBanco("Dt_UltimaEdicao")
                    Else
                        .DtUltimaEdicao = Nothing
                    End If

                    If (DadosDoBanco("Cd_CgcCpf") IsNot DBNull.Value) Then
                        .CdCgcCpf = DadosDoBanco("Cd_CgcCpf")
                    Else
                        .CdCgcCpf = String.Empty
                    End If

                    If (DadosDoBanco("No_CheckSum") IsNot DBNull.Value) Then
                        .NoCheckSum = DadosDoBanco("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                FechamentoDiario.Add(_FechamentoDiarioBO)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is left as the caller had it. Closing it here would break a caller
            ' that still has work to do on it.
            If DadosDoBanco IsNot Nothing Then
                DadosDoBanco.Close()
            End If
        End Try

        Return FechamentoDiario

    End Function

#End Region

#Region "Métodos"

    ''' <summary>
    ''' obtem a data do ultimo fechamento gerencial 
    ''' </summary>
    ''' <returns>Retorna DateTime</returns>
    Friend Function _obterDataDoUltimoFechamentoGerencial(ByRef CdPessoaUsuaria As Integer) As Date
        ' Makes a fresh DAL and returns its date for the given code as it stands. What the DAL
        ' returns when no closing exists is decided inside the DAL.
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Return FechamentoDiarioDAL._obterDataDoUltimoFechamentoGerencial(BDados, CdPessoaUsuaria)
    End Function

    ''' <summary>
    ''' obtem a data do ultimo fechamento Fiscal
    ''' </summary>
    ''' <returns>Retorna DateTime</returns>
    Friend Function _obterDataDoUltimoFechamentoFiscal(ByRef CdPessoaUsuaria As Integer) As Date
        ' Makes a fresh DAL and returns its fiscal date on the caller's open connection.
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Return FechamentoDiarioDAL._obterDataDoUltimoFechamentoFiscal(BDados, CdPessoaUsuaria)
    End Function

    ''' <summary>
    ''' obtem a data do ultimo fechamento de caixa
    ''' </summary>
    ''' <returns>Retorna DateTime</returns>
    Friend Function _obterDataDoUltimoFechamentoCaixa(ByRef CdPessoaUsuaria As Integer) As Date
        ' Makes a fresh DAL and returns its cash closing date on the caller's open connection.
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL
        Return FechamentoDiarioDAL._obterDataDoUltimoFechamentoCaixa(BDados, CdPessoaUsuaria)
    End Function

    Friend Sub _movimentoDiarioValidar(ByVal CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean)
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL

        ' Validation runs wholly in the DAL on the caller's open connection. Any failure reaches
        ' the caller as the DAL's exception.
        FechamentoDiarioDAL._movimentoDiarioValidar(BDados, CdPessoaUsuaria, DtInicial, DtFinal, IcRealizarFechamentoFiscal, IcRealizarFechamentoGerencial, IcRealizarFechamentoCaixa)
    End Sub

    Friend Sub _movimentoDiarioCorrigir(ByVal CdPessoaUsuaria As Integer, DtInicial As DateTime, DtFinal As DateTime, IcRealizarFechamentoFiscal As Boolean, IcRealizarFechamentoGerencial As Boolean, IcRealizarFechamentoCaixa As Boolean)
        Dim FechamentoDiarioDAL As IFechamentoDiarioDAL = FabricaDeDados.FabricarFechamentoDiarioDAL

        ' Correction runs on the caller's connection with no transaction started here. A caller
        ' that needs it to be atomic must open its own scope first.
        FechamentoDiarioDAL._movimentoDiarioCorrigir(BDados, CdPessoaUsuaria, DtInicial, DtFinal, IcRealizarFechamentoFiscal, IcRealizarFechamentoGerencial, IcRealizarFechamentoCaixa)

    End Sub

#End Region

#End Region

#Region "Eventos"

    Public Event AndamentoFechamentoDiario(ByVal DsAndamento As String)

#End Region

End Class
