''' <summary>
''' Business layer for stock inventory records: it checks the current user's permission flags, then
''' delegates reads and writes to a data-access object built by FabricaDeDados and to
''' InventarioDeEstoqueBO instances. Each instance holds one BancoDeDados, picked by module in the
''' public constructor, and shares it with every BO it builds or receives through DefinirBDados.
''' Public methods open that connection and close it in Finally; the Friend _consultar and _obter
''' leave the connection to their caller. Saves and deletes check permission first, then reopen the
''' connection inside a new TransactionScope. ExcluirInventarioEDependencias also removes linked
''' products and kardex entries.
''' </summary>
Public Class InventarioDeEstoqueBP
#Region "Construtores"
    ''' <summary>
    ''' Shared by the permission lookup, the DAL calls and every BO this class creates or passes on,
    ''' so all of them use one connection object.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Passed to Contexto._obterUsuario on every permission check and to the product BP built for
    ''' cascading deletes.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    ''' <summary>
    ''' Creating the class without a module always throws, so every usable instance gets its
    ''' BancoDeDados from one of the other constructors.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe InventarioDeEstoqueBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each listed module gets a BancoDeDados built for that same module. A module value not listed
    ''' in the Select matches no Case, so _BDados stays Nothing and later calls through BDados would
    ''' fail.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FCCadernoDeAtividadesVegetais
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.FCCadernoDeAtividadesVegetais)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FCCadernoDeCampo
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FCCadernoDeCampo)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.FCCadernoDigital
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.FCCadernoDigital)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.GestaoEscolar
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.GestaoEscolar)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFCe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFCe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CTe)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ContaCorrente
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ContaCorrente)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ControleDeEquipamentos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleDeEquipamentos)
            Case BriviLio.Valor.Comum.Enumerador.ModuloSistema.ClassificadorDeProdutos
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ClassificadorDeProdutos)
        End Select

        ' The user is stored whatever the module, because every later permission check reads it.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Friend constructor that reuses a BancoDeDados the caller already has, so this BP and the
    ''' caller share one connection object.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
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
#End Region

    ''' <summary>
    ''' Event that carries a progress description as a string.
    ''' </summary>
    Public Event AndamentoInventarioDeEstoque(DsAndamento As String)
#Region "Métodos de Acesso ao Banco de Dados"
    ''' <summary>
    ''' Lists inventories that match the filters. Each filter defaults to 0 or to #12:00:00 AM#,
    ''' which is the same value as Nothing for a Date, and is passed unchanged to the DAL. Returns
    ''' an empty list when no row matches, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdInventarioDeEstoque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal HrGeracaoInicial As Date = #12:00:00 AM#, Optional ByVal HrGeracaoFinal As Date = #12:00:00 AM#) As List(Of InventarioDeEstoqueBO)
        Dim InventarioDeEstoqueDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim Lista As New List(Of InventarioDeEstoqueBO)
        Try
            ' The connection is opened before the permission check, because _acessoPermitido reads
            ' the user through BDados.
            BDados.AbrirConexao()
            'Verifica Permissão do usuário 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The reader comes from the shared connection, so it must be read to the end before
            ' the Finally closes anything.
            reader = InventarioDeEstoqueDAL._consultar(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, HrGeracaoInicial, HrGeracaoFinal)

            ' One new BO is built per row, bound to this BP's BDados so it can save or delete
            ' itself later without calling DefinirBDados.
            While reader.Read()
                Dim x As InventarioDeEstoqueBO
                x = New InventarioDeEstoqueBO(BDados)
                With x
                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_InventarioDeEstoque") IsNot DBNull.Value Then
                        .CdInventarioDeEstoque = CInt(reader("Cd_InventarioDeEstoque"))
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Hr_Geracao") IsNot DBNull.Value Then
                        .HrGeracao = CDate(reader("Hr_Geracao"))
                    Else
                        ' A NULL generation time becomes Nothing, the default Date value, so
                        ' callers can't tell it apart from a stored midnight of year 1.
                        .HrGeracao = Nothing
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        ' NULL flags and numbers map to False or 0, and a NULL description maps to
                        ' String.Empty, so no property is left holding DBNull.
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CInt(reader("No_Andamento"))
                    Else
                        .NoAndamento = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ds_InventarioDeEstoque") IsNot DBNull.Value Then
                        .DsInventarioDeEstoque = CStr(reader("Ds_InventarioDeEstoque"))
                    Else
                        .DsInventarioDeEstoque = String.Empty
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioContagem") IsNot DBNull.Value Then
                        .CdFuncionarioContagem = CInt(reader("Cd_FuncionarioContagem"))
                    Else
                        .CdFuncionarioContagem = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioAjuste") IsNot DBNull.Value Then
                        .CdFuncionarioAjuste = CInt(reader("Cd_FuncionarioAjuste"))
                    Else
                        .CdFuncionarioAjuste = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                Lista.Add(x)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally runs on success and on failure, so the connection opened above is closed
            ' even when the permission check throws.
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return Lista
    End Function

    ''' <summary>
    ''' Reads a single inventory by its code and by the owning user code. Returns Nothing when the
    ''' DAL reader has no row, and only the first row is read if there are several.
    ''' </summary>
    Public Function Obter(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As InventarioDeEstoqueBO

        ' And is not short-circuiting, but the result is the same here: the call throws only when
        ' both codes are zero. For example (12, 0) or (0, 7) go on to the query, while (0, 0)
        ' throws before any connection is opened.
        If CdInventarioDeEstoque = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da InventarioDeEstoque, não foi informado o código para pesquisa")

        Dim InventarioDeEstoqueDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim InventarioDeEstoque As InventarioDeEstoqueBO = Nothing

        Try
            BDados.AbrirConexao()

            'Verifica Permissão do usuário 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = InventarioDeEstoqueDAL._obter(BDados, CdInventarioDeEstoque, CdPessoaUsuaria)
            ' If is used instead of While, so a second matching row would be ignored.
            If reader.Read() Then
                Dim x As New InventarioDeEstoqueBO(BDados)
                With x
                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_InventarioDeEstoque") IsNot DBNull.Value Then
                        .CdInventarioDeEstoque = CInt(reader("Cd_InventarioDeEstoque"))
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Hr_Geracao") IsNot DBNull.Value Then
                        .HrGeracao = CDate(reader("Hr_Geracao"))
                    Else
                        .HrGeracao = Nothing
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CInt(reader("No_Andamento"))
                    Else
                        .NoAndamento = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ds_InventarioDeEstoque") IsNot DBNull.Value Then
                        .DsInventarioDeEstoque = CStr(reader("Ds_InventarioDeEstoque"))
                    Else
                        .DsInventarioDeEstoque = String.Empty
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioContagem") IsNot DBNull.Value Then
                        .CdFuncionarioContagem = CInt(reader("Cd_FuncionarioContagem"))
                    Else
                        .CdFuncionarioContagem = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioAjuste") IsNot DBNull.Value Then
                        .CdFuncionarioAjuste = CInt(reader("Cd_FuncionarioAjuste"))
                    Else
                        .CdFuncionarioAjuste = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                InventarioDeEstoque = x
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not reader Is Nothing Then reader.Close()
        End Try
        ' Still Nothing when no row was found; callers must check for it before using the result.
        Return InventarioDeEstoque
    End Function

    ''' <summary>
    ''' Friend variant of Consultar for callers that already manage the connection. It calls neither
    ''' AbrirConexao nor FecharConexao, so the connection must already be open for both the
    ''' permission lookup and the DAL query.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdInventarioDeEstoque As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal HrGeracaoInicial As Date = #12:00:00 AM#, Optional ByVal HrGeracaoFinal As Date = #12:00:00 AM#) As List(Of InventarioDeEstoqueBO)
        Dim InventarioDeEstoqueDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim Lista As New List(Of InventarioDeEstoqueBO)
        Try
            'Verifica Permissão do usuário 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = InventarioDeEstoqueDAL._consultar(BDados, CdInventarioDeEstoque, CdPessoaUsuaria, HrGeracaoInicial, HrGeracaoFinal)

            While reader.Read()
                Dim x As InventarioDeEstoqueBO
                x = New InventarioDeEstoqueBO(BDados)
                With x
                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_InventarioDeEstoque") IsNot DBNull.Value Then
                        .CdInventarioDeEstoque = CInt(reader("Cd_InventarioDeEstoque"))
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Hr_Geracao") IsNot DBNull.Value Then
                        .HrGeracao = CDate(reader("Hr_Geracao"))
                    Else
                        .HrGeracao = Nothing
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CInt(reader("No_Andamento"))
                    Else
                        .NoAndamento = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ds_InventarioDeEstoque") IsNot DBNull.Value Then
                        .DsInventarioDeEstoque = CStr(reader("Ds_InventarioDeEstoque"))
                    Else
                        .DsInventarioDeEstoque = String.Empty
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioContagem") IsNot DBNull.Value Then
                        .CdFuncionarioContagem = CInt(reader("Cd_FuncionarioContagem"))
                    Else
                        .CdFuncionarioContagem = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioAjuste") IsNot DBNull.Value Then
                        .CdFuncionarioAjuste = CInt(reader("Cd_FuncionarioAjuste"))
                    Else
                        .CdFuncionarioAjuste = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With

                Lista.Add(x)

            End While

        Catch ex As Exception

            Throw ex
        Finally
            ' Only the reader is closed; the connection stays as the caller left it.
            If Not reader Is Nothing Then reader.Close()
        End Try

        Return Lista
    End Function

    ''' <summary>
    ''' Friend variant of Obter that runs on the caller's open connection, with the same (0, 0) rule
    ''' and the same Nothing result when no row is found.
    ''' </summary>
    Friend Function _obter(ByRef CdInventarioDeEstoque As Integer, ByRef CdPessoaUsuaria As Integer) As InventarioDeEstoqueBO

        ' Checked before the permission lookup, so an empty key throws even for a user who is not
        ' allowed to read.
        If CdInventarioDeEstoque = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da InventarioDeEstoque, não foi informado o código para pesquisa")

        Dim InventarioDeEstoqueDAL = FabricaDeDados.FabricarInventarioDeEstoqueDAL
        Dim reader As Common.DbDataReader = Nothing
        Dim InventarioDeEstoque As InventarioDeEstoqueBO = Nothing

        Try
            'Verifica Permissão do usuário 
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            reader = InventarioDeEstoqueDAL._obter(BDados, CdInventarioDeEstoque, CdPessoaUsuaria)
            If reader.Read() Then
                Dim x As New InventarioDeEstoqueBO(BDados)
                With x
                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_InventarioDeEstoque") IsNot DBNull.Value Then
                        .CdInventarioDeEstoque = CInt(reader("Cd_InventarioDeEstoque"))
                    Else
                        .CdInventarioDeEstoque = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CInt(reader("Cd_PessoaUsuaria"))
                    Else
                        .CdPessoaUsuaria = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Hr_Geracao") IsNot DBNull.Value Then
                        .HrGeracao = CDate(reader("Hr_Geracao"))
                    Else
                        .HrGeracao = Nothing
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(reader("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = False
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_Andamento") IsNot DBNull.Value Then
                        .NoAndamento = CInt(reader("No_Andamento"))
                    Else
                        .NoAndamento = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Ds_InventarioDeEstoque") IsNot DBNull.Value Then
                        .DsInventarioDeEstoque = CStr(reader("Ds_InventarioDeEstoque"))
                    Else
                        .DsInventarioDeEstoque = String.Empty
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioContagem") IsNot DBNull.Value Then
                        .CdFuncionarioContagem = CInt(reader("Cd_FuncionarioContagem"))
                    Else
                        .CdFuncionarioContagem = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("Cd_FuncionarioAjuste") IsNot DBNull.Value Then
                        .CdFuncionarioAjuste = CInt(reader("Cd_FuncionarioAjuste"))
                    Else
                        .CdFuncionarioAjuste = 0
                    End If

                    'Verifica se a coluna retornou algo para poder setar a priopriedade do objeto
                    If reader("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(reader("No_CheckSum"))
                    Else
                        .NoCheckSum = 0
                    End If

                End With
                InventarioDeEstoque = x
            End If

        Catch ex As Exception

            Throw ex
        Finally
            If Not reader Is Nothing Then reader.Close()
        End Try
        Return InventarioDeEstoque
    End Function

    ''' <summary>
    ''' Saves a batch in one transaction. Only items whose FoiAtualizado is True are written, so an
    ''' empty list, or one with no changes, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef InventarioDeEstoqueBO As List(Of InventarioDeEstoqueBO))
        Dim x As InventarioDeEstoqueBO

        Try
            ' The permission check runs on its own connection before the transaction scope exists,
            ' then that connection is closed.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even if the caller is already inside
            ' one, so this batch commits or rolls back apart from any outer scope.
            Using trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                ' The connection is reopened inside the scope so that the saves run under the new
                ' transaction.
                BDados.AbrirConexao()
                For Each x In InventarioDeEstoqueBO

                    If x.FoiAtualizado Then
                        ' Each BO is given this BP's BDados before saving, so it writes through
                        ' the connection opened inside the scope, even if it was built by another
                        ' BP.
                        x.DefinirBDados(BDados)
                        x._salvar()
                    End If
                Next
                ' Complete is reached only when every save succeeded. If any _salvar throws, the
                ' scope is disposed without Complete and all earlier saves in the batch roll back.
                trn.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the list overload for one BO, except that it saves whether or not FoiAtualizado
    ''' is set.
    ''' </summary>
    Public Sub Salvar(ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()
            ' A new, independent transaction wraps the single save, so a failure inside _salvar
            ' leaves nothing half written.
            Using trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                InventarioDeEstoqueBO.DefinirBDados(BDados)
                InventarioDeEstoqueBO._salvar()
                trn.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

#End Region

    'Cria uma nova Instancia de InventarioDeEstoque
    Public Function Novo() As InventarioDeEstoqueBO
        ' Checks the Alterar flag, not Incluir, before handing out a blank BO.
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' The Return runs before the Finally, so the connection is closed after the new BO is
            ' created. The BO keeps the BDados reference for later calls.
            Return New InventarioDeEstoqueBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function


    ''' <summary>
    ''' Inserts one inventory and returns the Integer produced by the BO's _incluir. Unlike Salvar
    ''' and Excluir, there is no TransactionScope here.
    ''' </summary>
    Public Function Incluir(ByRef InventarioDeEstoque As InventarioDeEstoqueBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binds the BO to this BP's connection, which is already open and has passed the
            ' Incluir check.
            InventarioDeEstoque.DefinirBDados(BDados)
            Return InventarioDeEstoque._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one inventory under the Alterar flag on the already-open connection, with no
    ''' transaction scope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef InventarioDeEstoque As InventarioDeEstoqueBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            InventarioDeEstoque.DefinirBDados(BDados)
            InventarioDeEstoque._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every BO in the list in one new transaction, with no FoiAtualizado filter; one
    ''' failing delete rolls back the others.
    ''' </summary>
    Public Sub Excluir(ByRef InventarioDeEstoqueBO As List(Of InventarioDeEstoqueBO), Optional ByVal IcSincronizando As Boolean = False)
        Dim x As InventarioDeEstoqueBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Each BO is rebound to the connection opened inside the scope before its _excluir
                ' runs.
                For Each x In InventarioDeEstoqueBO
                    x.DefinirBDados(BDados)
                    x._excluir()
                Next
                trn.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one BO in its own new transaction after the Excluir check.
    ''' </summary>
    Public Sub Excluir(ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO, Optional ByVal IcSincronizando As Boolean = False)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            Using trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                InventarioDeEstoqueBO.DefinirBDados(BDados)
                InventarioDeEstoqueBO._excluir()
                trn.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a product BP with the PontoDeVenda module and this BP's user, whatever module this
    ''' instance was built with.
    ''' </summary>
    Private Function _produtoEmInventarioDeEstoqueBP() As ProdutoEmInventarioDeEstoqueBP
        Return New ProdutoEmInventarioDeEstoqueBP(Comum.Enumerador.ModuloSistema.PontoDeVenda, usuarioVO)
    End Function

    ''' <summary>
    ''' Maps an operation name to the matching permission flag of the current user. Returns True
    ''' only when that flag equals the string "1". For example FlMInventarioDeEstoqueC = "1" allows
    ''' Consultar, while "0" or any other text returns False and the caller throws.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Permitido As Boolean = False

        ' The user is looked up again on every check, through BDados, so the connection must
        ' already be open when this runs.
        Dim UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar" : Permitido = (UsuarioBO.FlMInventarioDeEstoqueC = "1")
            Case "Incluir" : Permitido = (UsuarioBO.FlMInventarioDeEstoqueI = "1")
            Case "Alterar" : Permitido = (UsuarioBO.FlMInventarioDeEstoqueA = "1")
            Case "Excluir" : Permitido = (UsuarioBO.FlMInventarioDeEstoqueE = "1")
            ' Imprimir is allowed for any user, with no flag read.
            Case "Imprimir" : Permitido = True
            ' Any name not listed throws instead of returning False, so a mistyped operation name
            ' in a caller shows up as an error rather than a silent denial.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return Permitido
    End Function

    ''' <summary>
    ''' Deletes an inventory together with its product rows and their kardex entries, all in one new
    ''' transaction. Returns True once the transaction completes. Any failure rethrows instead of
    ''' returning False.
    ''' </summary>
    Public Function ExcluirInventarioEDependencias(ByRef InventarioDeEstoqueBO As InventarioDeEstoqueBO) As Boolean
        Dim Excluido As Boolean
        ' The product list is read through a separate product BP before the permission check and
        ' outside the transaction, filtered by inventory code and user code, with 0 as the third
        ' argument.
        Dim ListaDeProdutos As List(Of ProdutoEmInventarioDeEstoqueBO) = _produtoEmInventarioDeEstoqueBP().Consultar(InventarioDeEstoqueBO.CdInventarioDeEstoque, InventarioDeEstoqueBO.CdPessoaUsuaria, 0)
        ' One KardexBO is reused for every product and reset with Limpar each time, so values from
        ' one product don't carry into the next.
        Dim Kardex As New KardexBO(BDados)

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            BDados.FecharConexao()
            ' The children and the inventory are deleted in this one scope, so if any delete
            ' fails, every earlier delete in the loop rolls back too.
            Using trn As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                If ListaDeProdutos.Count > 0 Then
                    For Each Produto As ProdutoEmInventarioDeEstoqueBO In ListaDeProdutos
                        ' Only products with a positive kardex code have a kardex entry to remove;
                        ' for example, a product with CdKardex = 0 skips straight to its own
                        ' delete.
                        If Produto.CdKardex > 0 Then
                            With Kardex
                                .Limpar()
                                .CdPessoaUsuaria = Produto.CdPessoaUsuaria
                                .CdKardex = Produto.CdKardex
                                ' The kardex is loaded by user code and kardex code before it is
                                ' marked for deletion, so _excluir runs on a fully loaded object.
                                ._consultar()
                                ' NoEdicaoObjeto is set to Excluir before _excluir is called on
                                ' the loaded kardex.
                                .NoEdicaoObjeto = Comum.Enumerador.TipoEdicao.Excluir
                                ._excluir()
                            End With
                        End If
                        ' Each product is reloaded before its delete, in the same order used for
                        ' the kardex.
                        Produto._consultar()
                        Produto._excluir()
                    Next
                End If
                ' The inventory itself is deleted last, after all its products, using the
                ' connection opened inside the scope.
                InventarioDeEstoqueBO.DefinirBDados(BDados)
                InventarioDeEstoqueBO._excluir()
                ' Set before Complete, so True is returned only after every delete in the scope
                ' has run without throwing.
                Excluido = True
                trn.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

        ' Reached only after the scope has been disposed with Complete called and the connection
        ' closed in Finally.
        Return Excluido
    End Function
End Class
