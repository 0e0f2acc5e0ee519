''' <summary>
''' Coordinates reading and writing of tank stock reconciliation records, each keyed by user code,
''' reconciliation date and tank number. Every public method follows the same shape: open the shared
''' BancoDeDados connection, run _acessoPermitido, call the data layer built by FabricaDeDados, then
''' close the connection in a Finally block. Query methods turn each DbDataReader row into a
''' ConciliacaoEstoqueTanquesBO, replacing NULL columns with 0, False, Nothing or an empty string.
''' Multi-record saves and deletes reopen the connection inside a new TransactionScope, so the whole
''' batch commits together or not at all. The Friend _consultar and _obter variants never open or
''' close the connection, so they expect a caller that already holds it open.
''' </summary>
Public Class ConciliacaoEstoqueTanquesBP

    ''' <summary>
    ''' Shared by every method and handed to each business object through its constructor or
    ''' DefinirBDados, so all reads and writes made through this instance go through one connection
    ''' object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Held only so _acessoPermitido can resolve the user through Contexto._obterUsuario on each
    ''' call.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoConciliacaoEstoqueTanques(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module and user, or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ConciliacaoEstoqueTanquesBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' ByRef here does not change either argument; it only receives the module and the user.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds its own BancoDeDados with an empty second argument. A module
        ' value not matched here leaves _BDados as Nothing, and every later call that opens the
        ' connection then fails.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFe, "")
            Case Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCTe, "")
            Case Comum.Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMDFe, "")
            Case Comum.Enumerador.ModuloSistema.ValorPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorPDV, "")
            Case Comum.Enumerador.ModuloSistema.FinanceiroProprio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FinanceiroProprio, "")
            Case Comum.Enumerador.ModuloSistema.Solus
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Solus, "")
            Case Comum.Enumerador.ModuloSistema.Sastech
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sastech, "")
            Case Comum.Enumerador.ModuloSistema.Taf
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Taf, "")
            Case Comum.Enumerador.ModuloSistema.Target
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Target, "")
            Case Comum.Enumerador.ModuloSistema.MFlex
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MFlex, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller instead of creating one. This is the path meant
    ''' for the Friend _consultar and _obter methods, which depend on the caller's connection being
    ''' open already.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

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

    ''' <summary>
    ''' All three filters are optional and default to 0 or Nothing, where a Nothing DateTime is
    ''' DateTime.MinValue. The values are passed to the data layer unchanged, so how a zero filter
    ''' is treated is decided there.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal DtConciliacao As DateTime = Nothing,
                              Optional NoTanque As Byte = 0) As List(Of ConciliacaoEstoqueTanquesBO)
        ' A fresh data access object comes from the factory on each call; it holds no state across
        ' calls in this class.
        Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim ResultadoBOL As New List(Of ConciliacaoEstoqueTanquesBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader stays tied to the open connection, so every row must be read before the
            ' Finally block runs.
            Dr = ConciliacaoEstoqueTanquesDAO._consultar(BDados, CdPessoaUsuaria, DtConciliacao, NoTanque)
            While Dr.Read()
                Dim ConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(BDados)
                With ConciliacaoEstoqueTanquesBO
                    ' Each column is tested for DBNull before CType, because casting DBNull.Value
                    ' to Integer, Date or Boolean would throw. For example, a row with No_Tanque
                    ' NULL and Qt_Estoque 1500 produces NoTanque 0 and QtEstoque 1500.0.
                    If Dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Dt_Conciliacao") IsNot System.DBNull.Value Then
                        .DtConciliacao = CType(Dr("Dt_Conciliacao"), Date)
                    Else
                        .DtConciliacao = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    ' No_Tanque is cast to Byte, so a stored value outside 0 to 255 throws an
                    ' OverflowException and stops the whole query.
                    If Dr("No_Tanque") IsNot System.DBNull.Value Then
                        .NoTanque = CType(Dr("No_Tanque"), Byte)
                    Else
                        .NoTanque = 0
                    End If
                    If Dr("Qt_Estoque") IsNot System.DBNull.Value Then
                        .QtEstoque = CType(Dr("Qt_Estoque"), Double)
                    Else
                        .QtEstoque = 0
                    End If
                    If Dr("Cd_Produto") IsNot System.DBNull.Value Then
                        .CdProduto = CType(Dr("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Nm_Produto") IsNot System.DBNull.Value Then
                        .NmProduto = CType(Dr("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ResultadoBOL.Add(ConciliacaoEstoqueTanquesBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        ' Returns an empty list, not Nothing, when the reader yields no rows.
        Return ResultadoBOL
    End Function

    ''' <summary>
    ''' Looks up a single record by its full key and returns Nothing when no row matches. The ByRef
    ''' parameters are only read here and are never written back.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtConciliacao As DateTime, ByRef NoTanque As Byte) As ConciliacaoEstoqueTanquesBO
        ' Rejects only the case where all three keys are empty at once. For example, (0, Nothing,
        ' 0) throws, while (0, Nothing, 3) still goes to the data layer. Because And is used
        ' instead of AndAlso, all three comparisons are evaluated every time.
        If CdPessoaUsuaria = 0 And DtConciliacao = Nothing And NoTanque = 0 Then
            Throw New Exception("Erro na consulta da ConciliacaoEstoqueTanques, não foi informado o código para pesquisa")
        Else
            Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
            Dim Dr As System.Data.Common.DbDataReader
            Dim ResultadoBO As ConciliacaoEstoqueTanquesBO = Nothing
            Try
                BDados.AbrirConexao()
                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If
                Dr = ConciliacaoEstoqueTanquesDAO._obter(BDados, CdPessoaUsuaria, DtConciliacao, NoTanque)
                ' Only the first row is mapped; any extra rows the reader returns are ignored.
                If Dr.Read() Then
                    Dim ConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(BDados)
                    With ConciliacaoEstoqueTanquesBO
                        If Dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                            .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer)
                        Else
                            .CdPessoaUsuaria = 0
                        End If
                        If Dr("Dt_Conciliacao") IsNot System.DBNull.Value Then
                            .DtConciliacao = CType(Dr("Dt_Conciliacao"), Date)
                        Else
                            .DtConciliacao = Nothing
                        End If
                        If Dr("Ic_Sincronizado") IsNot System.DBNull.Value Then
                            .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                        Else
                            .IcSincronizado = False
                        End If
                        If Dr("No_Tanque") IsNot System.DBNull.Value Then
                            .NoTanque = CType(Dr("No_Tanque"), Byte)
                        Else
                            .NoTanque = 0
                        End If
                        If Dr("Qt_Estoque") IsNot System.DBNull.Value Then
                            .QtEstoque = CType(Dr("Qt_Estoque"), Double)
                        Else
                            .QtEstoque = 0
                        End If
                        If Dr("Cd_Produto") IsNot System.DBNull.Value Then
                            .CdProduto = CType(Dr("Cd_Produto"), Integer)
                        Else
                            .CdProduto = 0
                        End If
                        If Dr("Nm_Produto") IsNot System.DBNull.Value Then
                            .NmProduto = CType(Dr("Nm_Produto"), String)
                        Else
                            .NmProduto = String.Empty
                        End If
                        If Dr("No_CheckSum") IsNot System.DBNull.Value Then
                            .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    ResultadoBO = ConciliacaoEstoqueTanquesBO
                End If
            Catch ex As Exception
                Throw ex
            Finally
                BDados.FecharConexao()
                If Dr IsNot Nothing Then
                    Dr.Close()
                End If
            End Try
            Return ResultadoBO
        End If
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes BDados. The caller must already
    ''' hold the connection open, for example an instance built with the Friend constructor inside
    ''' another operation. Closing the connection here would end the caller's work.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                               Optional ByVal DtConciliacao As DateTime = Nothing,
                               Optional NoTanque As Byte = 0) As List(Of ConciliacaoEstoqueTanquesBO)
        Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim ResultadoBOL As New List(Of ConciliacaoEstoqueTanquesBO)
        Try
            ' The permission check still runs against the caller's open connection.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Dr = ConciliacaoEstoqueTanquesDAO._consultar(BDados, CdPessoaUsuaria, DtConciliacao, NoTanque)
            While Dr.Read()
                Dim ConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(BDados)
                With ConciliacaoEstoqueTanquesBO
                    If Dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                        .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If Dr("Dt_Conciliacao") IsNot System.DBNull.Value Then
                        .DtConciliacao = CType(Dr("Dt_Conciliacao"), Date)
                    Else
                        .DtConciliacao = Nothing
                    End If
                    If Dr("Ic_Sincronizado") IsNot System.DBNull.Value Then
                        .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If Dr("No_Tanque") IsNot System.DBNull.Value Then
                        .NoTanque = CType(Dr("No_Tanque"), Byte)
                    Else
                        .NoTanque = 0
                    End If
                    If Dr("Qt_Estoque") IsNot System.DBNull.Value Then
                        .QtEstoque = CType(Dr("Qt_Estoque"), Double)
                    Else
                        .QtEstoque = 0
                    End If
                    If Dr("Cd_Produto") IsNot System.DBNull.Value Then
                        .CdProduto = CType(Dr("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If
                    If Dr("Nm_Produto") IsNot System.DBNull.Value Then
                        .NmProduto = CType(Dr("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If
                    If Dr("No_CheckSum") IsNot System.DBNull.Value Then
                        .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ResultadoBOL.Add(ConciliacaoEstoqueTanquesBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed, which leaves the shared connection open for the caller to
            ' keep using.
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return ResultadoBOL
    End Function

    ''' <summary>
    ''' Connection-neutral version of Obter with the same all-empty key guard and the same
    ''' first-row-only mapping. It returns Nothing when there is no match.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtConciliacao As DateTime, ByRef NoTanque As Byte) As ConciliacaoEstoqueTanquesBO
        If CdPessoaUsuaria = 0 And DtConciliacao = Nothing And NoTanque = 0 Then
            Throw New Exception("Erro na consulta da ConciliacaoEstoqueTanques, não foi informado o código para pesquisa")
        Else
            Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
            Dim Dr As System.Data.Common.DbDataReader
            Dim ResultadoBO As ConciliacaoEstoqueTanquesBO = Nothing
            Try
                If Not _acessoPermitido("Consultar") Then
                    Throw New ErroGenericoException("Usuário não tem permissão para consultar")
                End If
                Dr = ConciliacaoEstoqueTanquesDAO._obter(BDados, CdPessoaUsuaria, DtConciliacao, NoTanque)
                If Dr.Read() Then
                    Dim ConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(BDados)
                    With ConciliacaoEstoqueTanquesBO
                        If Dr("Cd_PessoaUsuaria") IsNot System.DBNull.Value Then
                            .CdPessoaUsuaria = CType(Dr("Cd_PessoaUsuaria"), Integer)
                        Else
                            .CdPessoaUsuaria = 0
                        End If
                        If Dr("Dt_Conciliacao") IsNot System.DBNull.Value Then
                            .DtConciliacao = CType(Dr("Dt_Conciliacao"), Date)
                        Else
                            .DtConciliacao = Nothing
                        End If
                        If Dr("Ic_Sincronizado") IsNot System.DBNull.Value Then
                            .IcSincronizado = CType(Dr("Ic_Sincronizado"), Boolean)
                        Else
                            .IcSincronizado = False
                        End If
                        If Dr("No_Tanque") IsNot System.DBNull.Value Then
                            .NoTanque = CType(Dr("No_Tanque"), Byte)
                        Else
                            .NoTanque = 0
                        End If
                        If Dr("Qt_Estoque") IsNot System.DBNull.Value Then
                            .QtEstoque = CType(Dr("Qt_Estoque"), Double)
                        Else
                            .QtEstoque = 0
                        End If
                        If Dr("Cd_Produto") IsNot System.DBNull.Value Then
                            .CdProduto = CType(Dr("Cd_Produto"), Integer)
                        Else
                            .CdProduto = 0
                        End If
                        If Dr("Nm_Produto") IsNot System.DBNull.Value Then
                            .NmProduto = CType(Dr("Nm_Produto"), String)
                        Else
                            .NmProduto = String.Empty
                        End If
                        If Dr("No_CheckSum") IsNot System.DBNull.Value Then
                            .NoCheckSum = CType(Dr("No_CheckSum"), Integer)
                        Else
                            .NoCheckSum = 0
                        End If
                    End With
                    ResultadoBO = ConciliacaoEstoqueTanquesBO
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Dr IsNot Nothing Then
                    Dr.Close()
                End If
            End Try
            Return ResultadoBO
        End If
    End Function

    ''' <summary>
    ''' Saves a batch inside one new transaction, and only items whose FoiAtualizado is True are
    ''' written. An empty list, or one with no updated items, commits an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliacaoEstoqueTanquesBO As List(Of ConciliacaoEstoqueTanquesBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Else
                ' The connection opened for the permission check is closed before the scope is
                ' created. It is reopened inside the scope so the writes run while the new ambient
                ' transaction is current.
                BDados.FecharConexao()
                ' RequiresNew starts its own transaction even when the caller is already inside
                ' one, so this batch commits or rolls back on its own.
                Using Tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    For Each mConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO In ConciliacaoEstoqueTanquesBO
                        If mConciliacaoEstoqueTanquesBO.FoiAtualizado Then
                            ' Points each business object at this instance's connection before it
                            ' saves itself, so every item writes through the same connection that
                            ' was opened inside the scope.
                            mConciliacaoEstoqueTanquesBO.DefinirBDados(BDados)
                            mConciliacaoEstoqueTanquesBO._salvar()
                        End If
                    Next
                    ' Complete runs only after every item has been saved. If any _salvar throws,
                    ' the Using block disposes the scope without Complete, and the whole batch
                    ' rolls back.
                    Tx.Complete()
                End Using

            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record version of the batch Salvar. It saves the object whatever its FoiAtualizado
    ''' value, still inside a new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            Else
                BDados.FecharConexao()
                Using Tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    ConciliacaoEstoqueTanquesBO.DefinirBDados(BDados)
                    ConciliacaoEstoqueTanquesBO._salvar()
                    Tx.Complete()
                End Using
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Incluir permission and returns an empty business object bound to BDados. The
    ''' Finally block closes the connection before the caller receives the object, so that object
    ''' reopens it when it needs it.
    ''' </summary>
    Public Function Novo() As ConciliacaoEstoqueTanquesBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Else
                Return New ConciliacaoEstoqueTanquesBO(BDados)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inserts without a TransactionScope and returns the Integer produced by the business object's
    ''' _incluir. The Return inside Try still runs the Finally block, so the connection is closed
    ''' after the insert.
    ''' </summary>
    Public Function Incluir(ByRef ConciliacaoEstoqueTanques As ConciliacaoEstoqueTanquesBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Else
                ConciliacaoEstoqueTanques.DefinirBDados(BDados)
                Return ConciliacaoEstoqueTanques._incluir()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one record through its own _alterar, with no transaction scope, after checking the
    ''' Alterar permission.
    ''' </summary>
    Public Sub Alterar(ByRef ConciliacaoEstoqueTanques As ConciliacaoEstoqueTanquesBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Else
                ConciliacaoEstoqueTanques.DefinirBDados(BDados)
                ConciliacaoEstoqueTanques._alterar()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list inside one new transaction. Unlike the batch Salvar, there is
    ''' no FoiAtualizado filter here, so each item is removed.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliacaoEstoqueTanquesBO As List(Of ConciliacaoEstoqueTanquesBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Else
                BDados.FecharConexao()
                Using Tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    For Each mConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO In ConciliacaoEstoqueTanquesBO
                        mConciliacaoEstoqueTanquesBO.DefinirBDados(BDados)
                        mConciliacaoEstoqueTanquesBO._excluir()
                    Next
                    ' Reached only when all deletes have succeeded; a failure on any item rolls
                    ' back the items already deleted in this batch.
                    Tx.Complete()
                End Using
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-record delete with the same close, scope and reopen sequence as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ConciliacaoEstoqueTanquesBO As ConciliacaoEstoqueTanquesBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            Else
                BDados.FecharConexao()
                Using Tx As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                    BDados.AbrirConexao()
                    ConciliacaoEstoqueTanquesBO.DefinirBDados(BDados)
                    ConciliacaoEstoqueTanquesBO._excluir()
                    Tx.Complete()
                End Using
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission result. Each recognised name, including the spelling
    ''' Impremir, gives True. Any other string throws instead of returning False, so a caller's "If
    ''' Not" branch is reached only when the name is not recognised.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False
        ' The user lookup needs BDados, which is why each public caller opens the connection
        ' before this check runs.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                Permitido = True
            Case "Incluir"
                Permitido = True
            Case "Alterar"
                Permitido = True
            Case "Excluir"
                Permitido = True
            Case "Impremir"
                Permitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Permitido
    End Function

    ''' <summary>
    ''' Runs a single data layer operation for one user and date, recording CdFuncionarioFez as a
    ''' parameter. No permission check is made and no transaction scope is used, so atomicity
    ''' depends on that one data layer call.
    ''' </summary>
    Public Sub SalvarConciliacaoEstoqueTanques(ByVal CdPessoaUsuaria As Integer,
                                               ByVal DtConciliacao As Date,
                                               ByVal CdFuncionarioFez As Integer)
        Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
        Try
            BDados.AbrirConexao()
            ConciliacaoEstoqueTanquesDAO._salvarConciliacaoEstoqueTanques(BDados, CdPessoaUsuaria, DtConciliacao, CdFuncionarioFez)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns reconciliation results for one user, reconciliation date and stock date. It fills a
    ''' different set of fields from Consultar: pipe system, product name, physical quantity, system
    ''' quantity and difference. Key fields such as NoTanque stay at the object's defaults.
    ''' </summary>
    Public Function ConsultarResultadoConciliacaoEstoqueTanques(ByVal CdPessoaUsuaria As Integer,
                                                                ByVal DtConciliacao As Date,
                                                                ByVal DtEstoque As Date) As List(Of ConciliacaoEstoqueTanquesBO)
        Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
        Dim Dr As System.Data.Common.DbDataReader = Nothing
        Dim ResultadoBOL As New List(Of ConciliacaoEstoqueTanquesBO)
        Try
            BDados.AbrirConexao()
            ' No permission check is made before this query, unlike Consultar.
            Dr = ConciliacaoEstoqueTanquesDAO._consultarResultadoConciliacaoEstoqueTanques(BDados, CdPessoaUsuaria, DtConciliacao, DtEstoque)
            While Dr.Read()
                Dim ConciliacaoEstoqueTanquesBO As New ConciliacaoEstoqueTanquesBO(BDados)
                With ConciliacaoEstoqueTanquesBO
                    If Dr("Cd_SisTubulacao") IsNot System.DBNull.Value Then
                        .CdSisTubulacao = CType(Dr("Cd_SisTubulacao"), Integer)
                    Else
                        .CdSisTubulacao = 0
                    End If
                    If Dr("Nm_SisTubulacao") IsNot System.DBNull.Value Then
                        .NmSisTubulacao = CType(Dr("Nm_SisTubulacao"), String)
                    Else
                        .NmSisTubulacao = String.Empty
                    End If
                    If Dr("Nm_Produto") IsNot System.DBNull.Value Then
                        .NmProduto = CType(Dr("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If
                    ' These quantities are read as Decimal, while Qt_Estoque in Consultar is read
                    ' as Double, so each column's type must match its cast.
                    If Dr("Qt_EstoqueFisico") IsNot System.DBNull.Value Then
                        .QtEstoqueFisico = CType(Dr("Qt_EstoqueFisico"), Decimal)
                    Else
                        .QtEstoqueFisico = 0
                    End If
                    If Dr("Qt_EstoqueSistema") IsNot System.DBNull.Value Then
                        .QtEstoqueSistema = CType(Dr("Qt_EstoqueSistema"), Decimal)
                    Else
                        .QtEstoqueSistema = 0
                    End If
                    ' The difference is read as stored by the query, not computed here. For
                    ' example, if the query returns physical 1000, system 980 and difference 20,
                    ' the object holds exactly those three numbers.
                    If Dr("Qt_Diferenca") IsNot System.DBNull.Value Then
                        .QtDiferenca = CType(Dr("Qt_Diferenca"), Decimal)
                    Else
                        .QtDiferenca = 0
                    End If
                End With
                ResultadoBOL.Add(ConciliacaoEstoqueTanquesBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Dr IsNot Nothing Then
                Dr.Close()
            End If
        End Try
        Return ResultadoBOL
    End Function

    ''' <summary>
    ''' Hands a delete for one user to the data layer, without a permission check or transaction
    ''' scope; the connection is closed in Finally even if the delete fails.
    ''' </summary>
    Public Sub DeletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacao(ByVal CdPessoaUsuaria As Integer)
        Dim ConciliacaoEstoqueTanquesDAO As IConciliacaoEstoqueTanquesDAL = FabricaDeDados.FabricarConciliacaoEstoqueTanquesDAL
        Try
            BDados.AbrirConexao()
            ConciliacaoEstoqueTanquesDAO._deletarConciliacaoDeTanquesQueEstaSemConciliacaoEstoqueSisTubulacao(BDados, CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

End Class
