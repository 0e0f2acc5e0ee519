' Business layer for deactivated-tank records: it reads rows through an ITanqueDesativadoDAL from
' FabricaDeDados, maps each row into a TanqueDesativadoBO, and passes writes to the BO's own
' _salvar, _incluir, _alterar and _excluir methods. Each instance holds one BancoDeDados and one
' UsuarioVO, set in a constructor, and every operation reuses them. Public methods open the
' connection, check access through _acessoPermitido and close the connection in Finally. The
' Friend _consultar and _obter do the same reads but never open or close the connection, so their
' caller must already have it open. Batch saves and deletes reopen the connection inside a new
' TransactionScope so that all items are committed together.
Imports BriviLio.Valor.Comum

''' <summary>
''' Every business-process method goes through the database and user objects stored here. The class
''' has no state of its own beyond these two references.
''' </summary>
Public Class TanqueDesativadoBP

#Region " Declarações "
    ''' <summary>
    ''' The connection object shared by every method, and handed to each TanqueDesativadoBO it
    ''' creates or saves. It is built by the module constructor or passed in by the Friend
    ''' constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' The user passed to Contexto._obterUsuario each time an access check runs.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
#End Region

#Region " Construtores "

    ''' <summary>
    ''' Construtor sem módulo não é permitido
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Throwing here means no instance can exist without a BancoDeDados. Callers must use one
        ' of the two constructors that take a module or a database.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe TanqueDesativadoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Contrutor para as class o Business Processament recebera o banco de dados e armazenara no objeto
    ''' esse procedimento sera realizado para todos os Business da camada
    ''' </summary>
    ''' <param name="NoModuloSistema"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)


        ' Each listed module builds a BancoDeDados for that same module. A module value that
        ' matches none of these cases leaves _BDados as Nothing.
        Select Case NoModuloSistema

            Case Enumerador.ModuloSistema.Financeiro : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Contabil : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Nfe : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Nfe, "")
            Case Enumerador.ModuloSistema.Ponto : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Ponto, "")
            Case Enumerador.ModuloSistema.Comum : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Comum, "")
            Case Enumerador.ModuloSistema.eSocial : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.eSocial, "")
            Case Enumerador.ModuloSistema.eOUV : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.eOUV, "")
            Case Enumerador.ModuloSistema.Petro : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Petro, "")
            Case Enumerador.ModuloSistema.NFSE : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.NFSE, "")
            Case Enumerador.ModuloSistema.Licenca : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Licenca, "")
            Case Enumerador.ModuloSistema.Produto : Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Produto, "")
        End Select

        ' The user is stored whatever the module, even when no database was created above.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Contrutor para as class o Business Processament recebera o banco de dados e armazenara no objeto
    ''' esse procedimento sera realizado para todos os Business da camada
    ''' </summary>
    ''' <param name="BDados"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        ' Only the reference is kept, so this instance shares the caller's BancoDeDados and its
        ' open or closed state. This is what lets the Friend _consultar and _obter run on a
        ' connection the caller has already opened.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

#End Region

#Region " Propriedades "
    ''' <summary>
    ''' Read-only, so the database chosen at construction cannot be swapped later. The methods below
    ''' read it through this property.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return (Me._BDados)
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return (Me._usuarioVO)
        End Get
    End Property

#End Region

#Region " Eventos "
    Public Event AndamentoTanqueDesativado(ByVal DsAndamento As String)
#End Region

#Region " Metodos "

    ''' <summary>
    ''' Consultar as Tanques
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">código primario da tabela TANQUE_DESATIVADO</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtDesativacao As DateTime = Nothing, Optional ByVal NoTanque As Integer = 0) As List(Of TanqueDesativadoBO)

        ' A new DAL instance is made on each call, and none is kept as a field.
        Dim TanqueDesativadoDAL As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL()

        Dim drLeitor As Common.DbDataReader = Nothing
        Dim ListaTanqueDesativado As New List(Of TanqueDesativadoBO)
        Try

            ' The connection is opened before the access check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            Me.BDados.AbrirConexao()

            ' If access is denied, the Finally block still closes the connection and the reader,
            ' which is still Nothing at this point.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Optional filters keep their defaults (0, Nothing, 0) when omitted. How those
            ' defaults narrow or widen the query is decided by the DAL.
            drLeitor = TanqueDesativadoDAL._consultar(Me.BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)

            ' Each row read becomes one BO, so an empty result gives an empty list, never Nothing.
            Do While drLeitor.Read()

                ' Each BO gets the same BancoDeDados, so later calls on it use this instance's
                ' connection.
                Dim TanqueDesativado As New TanqueDesativadoBO(Me.BDados)

                With TanqueDesativado

                    ' Every column is tested for DBNull and given a default: 0, False, Nothing or
                    ' String.Empty. This means a BO never holds DBNull.
                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drLeitor("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = CType(drLeitor("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If

                    If drLeitor("Cd_SisTubulacao") IsNot DBNull.Value Then
                        ' CType to Byte throws an OverflowException if the stored value is outside
                        ' 0 to 255.
                        .CdSisTubulacao = CType(drLeitor("Cd_SisTubulacao"), Byte)
                    Else
                        .CdSisTubulacao = 0
                    End If

                    If drLeitor("Dt_Desativacao") IsNot DBNull.Value Then
                        .DtDesativacao = CType(drLeitor("Dt_Desativacao"), DateTime)
                    Else
                        ' For a DateTime, Nothing is DateTime.MinValue. A missing date therefore
                        ' reads back as MinValue, the same value the filter parameters use for
                        ' "not given".
                        .DtDesativacao = Nothing
                    End If

                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If drLeitor("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CType(drLeitor("No_Tanque"), Integer)
                    Else
                        .NoTanque = 0
                    End If

                    If drLeitor("Qt_Capacidade") IsNot DBNull.Value Then
                        .QtCapacidade = CType(drLeitor("Qt_Capacidade"), Decimal)
                    Else
                        .QtCapacidade = 0.0
                    End If


                    ' para os campos virtuais

                    If drLeitor("Nm_Produto") IsNot DBNull.Value Then
                        ' Nm_Produto and No_CheckSum are extra columns returned with the query,
                        ' mapped the same way as the table columns above.
                        .NmProduto = CType(drLeitor("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaTanqueDesativado.Add(TanqueDesativado)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' The connection and the reader are released whether mapping succeeds or throws. The
            ' reader is closed only if the DAL call got far enough to assign it.
            Me.BDados.FecharConexao()
            If drLeitor IsNot Nothing Then
                drLeitor.Close()
            End If
        End Try

        ' If an exception is thrown, it passes to the caller and this return is not reached.
        Return ListaTanqueDesativado

    End Function

    ''' <summary>
    ''' obter o Tanque Desativado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">código primario da tabela TanqueDesativado</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As DateTime, ByRef NoTanque As Integer) As TanqueDesativadoBO

        ' The call is rejected only when all three keys are empty. For example, (0, a real date,
        ' 0) passes and is handed to the DAL with only the date set. And is not short-circuiting,
        ' so all three comparisons are always evaluated.
        If (CdPessoaUsuaria = 0 And DtDesativacao = Nothing And NoTanque = 0) Then
            Throw New Exception("Erro na consulta da TanqueDesativado, não foi informado o código para pesquisa")
        End If

        Dim TanqueDesativadoDAL As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL()

        Dim drLeitor As Common.DbDataReader = Nothing
        Dim TanqueDesativado As TanqueDesativadoBO = Nothing
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Parameters are ByRef, but this method only passes them on to the DAL. Whether the
            ' DAL changes them is not visible here.
            drLeitor = TanqueDesativadoDAL._obter(Me.BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)

            ' Only the first row is read. If there is no row, TanqueDesativado stays Nothing and
            ' Nothing is returned instead of an exception.
            If drLeitor.Read() Then

                TanqueDesativado = New TanqueDesativadoBO(Me.BDados)

                With TanqueDesativado

                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drLeitor("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = CType(drLeitor("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If

                    If drLeitor("Cd_SisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = CType(drLeitor("Cd_SisTubulacao"), Byte)
                    Else
                        .CdSisTubulacao = 0
                    End If

                    If drLeitor("Dt_Desativacao") IsNot DBNull.Value Then
                        .DtDesativacao = CType(drLeitor("Dt_Desativacao"), DateTime)
                    Else
                        .DtDesativacao = Nothing
                    End If

                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If drLeitor("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CType(drLeitor("No_Tanque"), Integer)
                    Else
                        .NoTanque = 0
                    End If

                    If drLeitor("Qt_Capacidade") IsNot DBNull.Value Then
                        .QtCapacidade = CType(drLeitor("Qt_Capacidade"), Decimal)
                    Else
                        .QtCapacidade = 0.0
                    End If


                    ' para os campos virtuais

                    If drLeitor("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = CType(drLeitor("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If drLeitor IsNot Nothing Then
                drLeitor.Close()
            End If
        End Try

        ' Callers must check for Nothing, because a search with valid keys can still find no
        ' record.
        Return TanqueDesativado

    End Function

    ''' <summary>
    ''' Consultar as Tanques
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">código primario da tabela TANQUE_DESATIVADO</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal DtDesativacao As DateTime = Nothing, Optional ByVal NoTanque As Integer = 0) As List(Of TanqueDesativadoBO)

        ' Same mapping as Consultar, but no AbrirConexao or FecharConexao. The caller owns the
        ' connection lifetime, which lets this run inside a transaction or connection the caller
        ' already has open.
        Dim TanqueDesativadoDAL As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL()

        Dim drLeitor As Common.DbDataReader = Nothing
        Dim ListaTanqueDesativado As New List(Of TanqueDesativadoBO)
        Try

            ' The access check still runs here, so a Friend caller is subject to the same rule as
            ' public callers.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            drLeitor = TanqueDesativadoDAL._consultar(Me.BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)

            Do While drLeitor.Read()

                Dim TanqueDesativado As New TanqueDesativadoBO(Me.BDados)

                With TanqueDesativado

                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drLeitor("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = CType(drLeitor("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If

                    If drLeitor("Cd_SisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = CType(drLeitor("Cd_SisTubulacao"), Byte)
                    Else
                        .CdSisTubulacao = 0
                    End If

                    If drLeitor("Dt_Desativacao") IsNot DBNull.Value Then
                        .DtDesativacao = CType(drLeitor("Dt_Desativacao"), DateTime)
                    Else
                        .DtDesativacao = Nothing
                    End If

                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If drLeitor("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CType(drLeitor("No_Tanque"), Integer)
                    Else
                        .NoTanque = 0
                    End If

                    If drLeitor("Qt_Capacidade") IsNot DBNull.Value Then
                        .QtCapacidade = CType(drLeitor("Qt_Capacidade"), Decimal)
                    Else
                        .QtCapacidade = 0.0
                    End If


                    ' para os campos virtuais

                    If drLeitor("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = CType(drLeitor("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

                ListaTanqueDesativado.Add(TanqueDesativado)

            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed. The connection stays in whatever state the caller left
            ' it.
            If drLeitor IsNot Nothing Then
                drLeitor.Close()
            End If
        End Try

        Return ListaTanqueDesativado

    End Function

    ''' <summary>
    ''' obter o Tanque Desativado
    ''' </summary>
    ''' <param name="CdPessoaUsuaria">código primario da tabela TanqueDesativado</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer, ByRef DtDesativacao As DateTime, ByRef NoTanque As Integer) As TanqueDesativadoBO

        ' Same key guard as Obter: at least one of the three keys must differ from 0 or Nothing.
        If (CdPessoaUsuaria = 0 And DtDesativacao = Nothing And NoTanque = 0) Then
            Throw New Exception("Erro na consulta da TanqueDesativado, não foi informado o código para pesquisa")
        End If

        Dim TanqueDesativadoDAL As ITanqueDesativadoDAL = FabricaDeDados.FabricarTanqueDesativadoDAL()

        Dim drLeitor As Common.DbDataReader = Nothing
        Dim TanqueDesativado As TanqueDesativadoBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Runs on the caller's connection, which must already be open.
            drLeitor = TanqueDesativadoDAL._obter(Me.BDados, CdPessoaUsuaria, DtDesativacao, NoTanque)

            If drLeitor.Read() Then

                TanqueDesativado = New TanqueDesativadoBO(Me.BDados)

                With TanqueDesativado

                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    If drLeitor("Cd_Produto") IsNot DBNull.Value Then
                        .CdProduto = CType(drLeitor("Cd_Produto"), Integer)
                    Else
                        .CdProduto = 0
                    End If

                    If drLeitor("Cd_SisTubulacao") IsNot DBNull.Value Then
                        .CdSisTubulacao = CType(drLeitor("Cd_SisTubulacao"), Byte)
                    Else
                        .CdSisTubulacao = 0
                    End If

                    If drLeitor("Dt_Desativacao") IsNot DBNull.Value Then
                        .DtDesativacao = CType(drLeitor("Dt_Desativacao"), DateTime)
                    Else
                        .DtDesativacao = Nothing
                    End If

                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If

                    If drLeitor("No_Tanque") IsNot DBNull.Value Then
                        .NoTanque = CType(drLeitor("No_Tanque"), Integer)
                    Else
                        .NoTanque = 0
                    End If

                    If drLeitor("Qt_Capacidade") IsNot DBNull.Value Then
                        .QtCapacidade = CType(drLeitor("Qt_Capacidade"), Decimal)
                    Else
                        .QtCapacidade = 0.0
                    End If



                    ' para os campos virtuais

                    If drLeitor("Nm_Produto") IsNot DBNull.Value Then
                        .NmProduto = CType(drLeitor("Nm_Produto"), String)
                    Else
                        .NmProduto = String.Empty
                    End If

                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drLeitor IsNot Nothing Then
                drLeitor.Close()
            End If
        End Try

        ' Returns Nothing when no row matched, just as Obter does.
        Return TanqueDesativado

    End Function

    ''' <summary>
    ''' Salva uma coleção de Tanque Desativado
    ''' </summary>        
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef TanqueDesativadoBO As List(Of TanqueDesativadoBO))

        ' The access check runs on a plain connection. That connection is then closed, and the
        ' save itself runs on a fresh one opened inside the transaction scope below.
        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'para  não ocorrer lock das tabela fecho a conexao e gero uma transação para cada TanqueDesativadoBO
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction separate from any the caller may have. Opening
            ' BDados inside the using block places that connection within this scope.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each TanqueDesativado As TanqueDesativadoBO In TanqueDesativadoBO
                    ' Only BOs flagged as updated are written; the others are skipped. An empty
                    ' list, or one with no updated items, completes the scope without writing
                    ' anything.
                    If TanqueDesativado.FoiAtualizado Then
                        TanqueDesativado.DefinirBDados(Me.BDados)
                        TanqueDesativado._salvar()
                    End If
                Next

                ' Complete is reached only if every _salvar succeeded. If any item throws, the
                ' scope is disposed without Complete and the work done in it is rolled back,
                ' including items saved earlier in the loop.
                Scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after the scope has been disposed, so the connection is closed both after a
            ' commit and after a rollback.
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Salva uma Tanque Desativado
    ''' </summary>        
    ''' <remarks></remarks>
    Public Sub Salvar(ByRef TanqueDesativadoBO As TanqueDesativadoBO)


        Try

            ' The single-object save follows the same sequence as the list version: check, close,
            ' reopen inside a new scope, save, complete. There is no FoiAtualizado check here, so
            ' the BO is saved unconditionally.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'para  não ocorrer lock das tabela fecho a conexao e gero uma transação para cada TanqueDesativadoBO
            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' The BO is pointed at this instance's connection before saving, whatever database
                ' it was created with.
                TanqueDesativadoBO.DefinirBDados(Me.BDados)
                TanqueDesativadoBO._salvar()

                Scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Obter novo com os atributos criados na tabela
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Novo() As TanqueDesativadoBO

        ' The connection is opened only so the access check can look up the user. The new BO is
        ' not loaded from the database.
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            ' Finally still runs after this return value is computed, so the BO comes back with a
            ' reference to a connection that is now closed.
            Return New TanqueDesativadoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Inclui
    ''' </summary>
    ''' <param name="TanqueDesativado"></param>
    ''' <remarks></remarks>
    Public Function Incluir(ByRef TanqueDesativado As TanqueDesativadoBO) As Integer

        Try
            ' Incluir and Alterar run without a TransactionScope, on the plain connection opened
            ' here.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            TanqueDesativado.DefinirBDados(Me.BDados)
            ' Returns whatever integer the BO's _incluir produces. That value is passed through
            ' unchanged.
            Return TanqueDesativado._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Altera
    ''' </summary>
    ''' <param name="TanqueDesativado"></param>
    ''' <remarks></remarks>
    Public Sub Alterar(ByRef TanqueDesativado As TanqueDesativadoBO)

        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            TanqueDesativado.DefinirBDados(Me.BDados)
            ' The permission is checked under the name "Alterar", the same one used by Salvar and
            ' Novo.
            TanqueDesativado._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Excluir uma coleção de Tanque Desativado
    ''' </summary>
    ''' <param name="TanqueDesativadoBO"></param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef TanqueDesativadoBO As List(Of TanqueDesativadoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' Unlike the list Salvar, the delete loop below has no FoiAtualizado filter: every BO
            ' in the list is deleted.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'para  não ocorrer lock das tabela fecho a conexao e gero uma transação para cada TanqueDesativadoBO
            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' Deletes run in list order within one scope. A failure on any item rolls back the
                ' deletes already made.
                For Each TanqueDesativado As TanqueDesativadoBO In TanqueDesativadoBO
                    TanqueDesativado.DefinirBDados(Me.BDados)
                    TanqueDesativado._excluir()
                Next

                ' If the list is empty, the scope still completes with nothing to commit.
                Scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Excluir um Tanque Desativado
    ''' </summary>
    ''' <param name="TanqueDesativadoBO"></param>
    ''' <remarks></remarks>
    Public Sub Excluir(ByRef TanqueDesativadoBO As TanqueDesativadoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            ' The single-object delete uses the same check, close, reopen-in-scope pattern as the
            ' list version, but with one BO.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            'para  não ocorrer lock das tabela fecho a conexao e gero uma transação para cada TanqueDesativadoBO
            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' The BO is bound to this instance's connection, which was just opened inside the
                ' scope, so the delete runs under that transaction.
                TanqueDesativadoBO.DefinirBDados(Me.BDados)
                TanqueDesativadoBO._excluir()

                Scope.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Verifica se o MetodoInvocado esta sendo chamado de acordo com as permissões 
    ''' do sistema e permissões individais para usuário
    ''' </summary>
    ''' <param name="dsMetodo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks> 
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        ' Starts as False, but every name the Select accepts sets it to True. An unknown name
        ' throws instead of returning False.
        Dim temAcessoGenerico As Boolean = False

        Dim Usuario As UsuarioBO
        ' The user is looked up on every check, which is why BDados must already be usable when
        ' this runs.
        Usuario = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        ' Matching is an exact, case-sensitive string comparison. For example, "Consultar" returns
        ' True, while "consultar" reaches Case Else and throws.
        Select Case dsMetodo

            Case "Consultar"
                temAcessoGenerico = True

            Case "Incluir"
                temAcessoGenerico = True

            Case "Alterar"
                temAcessoGenerico = True

            Case "Excluir"
                temAcessoGenerico = True

            Case "Impremir"
                temAcessoGenerico = True

            ' Any method name not listed above throws ErroGenericoException instead of returning
            ' False. The callers' own "não tem permissão" branches are therefore reached only if
            ' one of the listed cases returns False.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return temAcessoGenerico

    End Function

#End Region

End Class
