' Business layer for Lembrete records: it reads rows through an ILembreteDAL obtained from
' FabricaDeDados and turns each row into a LembreteBO, and it sends saves, inserts, updates and
' deletes to the LembreteBO objects themselves after handing them its BancoDeDados. Each Public
' method opens the connection, runs _acessoPermitido with its operation name, does its work and
' closes the connection in Finally. The Friend _consultar and _obter skip the open and close, so
' they run on a connection that the caller has already opened. Salvar and Excluir close the
' connection after the permission check and reopen it inside a new TransactionScope, so a whole
' batch is written under one scope that completes only after every call succeeds. The only state
' shared across calls is the BancoDeDados and UsuarioVO set at construction.
Imports BriviLio.Valor.Comum

Public Class LembreteBP

    ''' <summary>
    ''' Connection wrapper that this class opens, closes and passes to the DAL and to each
    ''' LembreteBO it builds or writes.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Identity that _acessoPermitido hands to Contexto._obterUsuario before it checks an operation
    ''' name.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    ''' <summary>
    ''' Always throws, so no instance can exist without a module or a BancoDeDados to work against.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LembreteBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Builds a BancoDeDados for the given module with an empty second argument; a module value not
    ''' listed in the Select leaves _BDados as Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.SysVend
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysVend, "")
            Case Enumerador.ModuloSistema.SysRecibo
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysRecibo, "")
            Case Enumerador.ModuloSistema.SysFinanc
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysFinanc, "")
            Case Enumerador.ModuloSistema.SysEstoque
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysEstoque, "")
            Case Enumerador.ModuloSistema.BO
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.BO, "")
            Case Enumerador.ModuloSistema.SysBanco
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysBanco, "")
            Case Enumerador.ModuloSistema.SysCtaDespesa
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysCtaDespesa, "")
            Case Enumerador.ModuloSistema.SysCheques
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysCheques, "")
            Case Enumerador.ModuloSistema.SysEmpresa
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysEmpresa, "")
            Case Enumerador.ModuloSistema.SysAcesso
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysAcesso, "")
            Case Enumerador.ModuloSistema.SysUnidFederacao
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.SysUnidFederacao, "")
        End Select

        ' The user is stored whichever module branch ran.
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that the caller already holds, so this instance works on the caller's
    ''' connection; this suits _consultar and _obter, which never open one themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    ''' <summary>
    ''' Read by _acessoPermitido; it is never reassigned after construction.
    ''' </summary>
    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoLembrete(ByVal DsAndamento As String)

    ''' <summary>
    ''' Opens the connection, checks "Consultar", then maps every row from the DAL's _consultar into
    ''' a new LembreteBO bound to the same BancoDeDados; with no rows it returns an empty list, not
    ''' Nothing. Both filters default to 0 and reach the DAL unchanged.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdLembrete As Integer = 0, Optional ByVal CdPessoa As Integer = 0) As List(Of LembreteBO)
        Dim Dao As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
        ' Starts as Nothing so the Finally can tell whether the DAL ever returned a reader.
        Dim DRResultado As Common.DbDataReader = Nothing
        Dim ColecaoDePersistencia As New List(Of LembreteBO)
        Try
            ' The permission check below queries the user through BDados, so the connection must
            ' be open before it runs.
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            'Execulta o comando para retorna o DataBase
            DRResultado = Dao._consultar(Me.BDados, CdLembrete, CdPessoa)
            While DRResultado.Read
                Dim lembrete As LembreteBO = New LembreteBO(Me.BDados)
                With lembrete
                    ' Each column is tested for DBNull before the cast, because CType on
                    ' DBNull.Value would throw; NULL integers become 0, NULL strings become
                    ' String.Empty, and a NULL Ic_Sincronizado becomes False.
                    If DRResultado("Cd_Lembrete") IsNot DBNull.Value Then
                        .CdLembrete = CType(DRResultado("Cd_Lembrete"), Integer)
                    Else
                        .CdLembrete = 0
                    End If
                    If DRResultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(DRResultado("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If DRResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(DRResultado("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DRResultado("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = CType(DRResultado("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    ' Assigning Nothing to a Date gives its default value (#1/1/0001#), so a NULL
                    ' Dt_Lembrete cannot be told apart from that date once it is in the object.
                    If DRResultado("Dt_Lembrete") IsNot DBNull.Value Then
                        .DtLembrete = CType(DRResultado("Dt_Lembrete"), Date)
                    Else
                        .DtLembrete = Nothing
                    End If
                    If DRResultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(DRResultado("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If DRResultado("Nm_Assunto") IsNot DBNull.Value Then
                        .NmAssunto = CType(DRResultado("Nm_Assunto"), String)
                    Else
                        .NmAssunto = String.Empty
                    End If
                    If DRResultado("No_Documento") IsNot DBNull.Value Then
                        .NoDocumento = CType(DRResultado("No_Documento"), Integer)
                    Else
                        .NoDocumento = 0
                    End If
                    ' The column is narrowed to Byte, so a stored value outside 0 to 255 makes the
                    ' conversion throw an OverflowException and ends the whole query.
                    If DRResultado("No_TipoDocumento") IsNot DBNull.Value Then
                        .NoTipoDocumento = CType(DRResultado("No_TipoDocumento"), Byte)
                    Else
                        .NoTipoDocumento = 0
                    End If
                    If DRResultado("Te_Lembrete") IsNot DBNull.Value Then
                        .TeLembrete = CType(DRResultado("Te_Lembrete"), String)
                    Else
                        .TeLembrete = String.Empty
                    End If
                    If DRResultado("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(DRResultado("Nm_Usuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If
                    If DRResultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(DRResultado("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' Objects keep the order in which the reader returned them.
                ColecaoDePersistencia.Add(lembrete)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on any exception, so the connection opened above is released and
            ' the reader is closed either way.
            Me.BDados.FecharConexao()
            If DRResultado IsNot Nothing Then DRResultado.Close()
        End Try
        Return ColecaoDePersistencia
    End Function
    ''' <summary>
    ''' Single-record counterpart of Consultar: only the first row the DAL returns is read, and
    ''' Nothing comes back when there is none. For example, CdLembrete = 0 with CdPessoa = 5 passes
    ''' the guard, while both 0 throws before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As LembreteBO
        ' And evaluates both sides, which is harmless here since both are plain Integer
        ' comparisons.
        If CdLembrete = 0 And CdPessoa = 0 Then Throw New Exception("Erro na consulta da Lembrete, não foi informado o código para pesquisa")
        Dim Dao As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
        Dim DRResultado As Common.DbDataReader = Nothing
        Dim ColecaoDePersistencia As LembreteBO = Nothing
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            'Execulta o comando para retorna o DataBase
            DRResultado = Dao._obter(Me.BDados, CdLembrete, CdPessoa)
            ' If instead of While: any further rows are left unread.
            If DRResultado.Read Then
                Dim lembrete As LembreteBO = New LembreteBO(Me.BDados)
                With lembrete
                    If DRResultado("Cd_Lembrete") IsNot DBNull.Value Then
                        .CdLembrete = CType(DRResultado("Cd_Lembrete"), Integer)
                    Else
                        .CdLembrete = 0
                    End If
                    If DRResultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(DRResultado("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If DRResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(DRResultado("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DRResultado("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = CType(DRResultado("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If DRResultado("Dt_Lembrete") IsNot DBNull.Value Then
                        .DtLembrete = CType(DRResultado("Dt_Lembrete"), Date)
                    Else
                        .DtLembrete = Nothing
                    End If
                    If DRResultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(DRResultado("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If DRResultado("Nm_Assunto") IsNot DBNull.Value Then
                        .NmAssunto = CType(DRResultado("Nm_Assunto"), String)
                    Else
                        .NmAssunto = String.Empty
                    End If
                    If DRResultado("No_Documento") IsNot DBNull.Value Then
                        .NoDocumento = CType(DRResultado("No_Documento"), Integer)
                    Else
                        .NoDocumento = 0
                    End If
                    If DRResultado("No_TipoDocumento") IsNot DBNull.Value Then
                        .NoTipoDocumento = CType(DRResultado("No_TipoDocumento"), Byte)
                    Else
                        .NoTipoDocumento = 0
                    End If
                    If DRResultado("Te_Lembrete") IsNot DBNull.Value Then
                        .TeLembrete = CType(DRResultado("Te_Lembrete"), String)
                    Else
                        .TeLembrete = String.Empty
                    End If
                    If DRResultado("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(DRResultado("Nm_Usuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If
                    If DRResultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(DRResultado("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ' The variable name suggests a collection, but it holds the single mapped object
                ' and stays Nothing when Read found no row.
                ColecaoDePersistencia = lembrete
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DRResultado IsNot Nothing Then DRResultado.Close()
        End Try
        Return ColecaoDePersistencia
    End Function
    ''' <summary>
    ''' Same mapping as Consultar, but without AbrirConexao or FecharConexao: the caller must have
    ''' BDados open already, and the connection is still open on return. Only the reader is closed
    ''' here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdLembrete As Integer = 0, Optional ByVal CdPessoa As Integer = 0) As List(Of LembreteBO)
        Dim Dao As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
        Dim DRResultado As Common.DbDataReader = Nothing
        Dim ColecaoDePersistencia As New List(Of LembreteBO)
        Try
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            'Execulta o comando para retorna o DataBase
            DRResultado = Dao._consultar(Me.BDados, CdLembrete, CdPessoa)
            While DRResultado.Read
                Dim lembrete As LembreteBO = New LembreteBO(Me.BDados)
                With lembrete
                    If DRResultado("Cd_Lembrete") IsNot DBNull.Value Then
                        .CdLembrete = CType(DRResultado("Cd_Lembrete"), Integer)
                    Else
                        .CdLembrete = 0
                    End If
                    If DRResultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(DRResultado("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If DRResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(DRResultado("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DRResultado("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = CType(DRResultado("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If DRResultado("Dt_Lembrete") IsNot DBNull.Value Then
                        .DtLembrete = CType(DRResultado("Dt_Lembrete"), Date)
                    Else
                        .DtLembrete = Nothing
                    End If
                    If DRResultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(DRResultado("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If DRResultado("Nm_Assunto") IsNot DBNull.Value Then
                        .NmAssunto = CType(DRResultado("Nm_Assunto"), String)
                    Else
                        .NmAssunto = String.Empty
                    End If
                    If DRResultado("No_Documento") IsNot DBNull.Value Then
                        .NoDocumento = CType(DRResultado("No_Documento"), Integer)
                    Else
                        .NoDocumento = 0
                    End If
                    If DRResultado("No_TipoDocumento") IsNot DBNull.Value Then
                        .NoTipoDocumento = CType(DRResultado("No_TipoDocumento"), Byte)
                    Else
                        .NoTipoDocumento = 0
                    End If
                    If DRResultado("Te_Lembrete") IsNot DBNull.Value Then
                        .TeLembrete = CType(DRResultado("Te_Lembrete"), String)
                    Else
                        .TeLembrete = String.Empty
                    End If
                    If DRResultado("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(DRResultado("Nm_Usuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If
                    If DRResultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(DRResultado("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ColecaoDePersistencia.Add(lembrete)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed but the connection is left alone, because this method does not
            ' own it.
            If DRResultado IsNot Nothing Then DRResultado.Close()
        End Try
        Return ColecaoDePersistencia
    End Function
    ''' <summary>
    ''' Same as Obter, including the guard when both codes are 0, but it expects an already open
    ''' connection and leaves it open.
    ''' </summary>
    Friend Function _obter(ByRef CdLembrete As Integer, ByRef CdPessoa As Integer) As LembreteBO
        If CdLembrete = 0 And CdPessoa = 0 Then Throw New Exception("Erro na consulta da Lembrete, não foi informado o código para pesquisa")
        Dim Dao As ILembreteDAL = FabricaDeDados.FabricarLembreteDAL
        Dim DRResultado As Common.DbDataReader = Nothing
        Dim ColecaoDePersistencia As LembreteBO = Nothing
        Try
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            'Execulta o comando para retorna o DataBase
            DRResultado = Dao._obter(Me.BDados, CdLembrete, CdPessoa)
            If DRResultado.Read Then
                Dim lembrete As LembreteBO = New LembreteBO(Me.BDados)
                With lembrete
                    If DRResultado("Cd_Lembrete") IsNot DBNull.Value Then
                        .CdLembrete = CType(DRResultado("Cd_Lembrete"), Integer)
                    Else
                        .CdLembrete = 0
                    End If
                    If DRResultado("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CType(DRResultado("Cd_Pessoa"), Integer)
                    Else
                        .CdPessoa = 0
                    End If
                    If DRResultado("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = CType(DRResultado("Cd_PessoaUsuaria"), Integer)
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If DRResultado("Cd_Usuario") IsNot DBNull.Value Then
                        .CdUsuario = CType(DRResultado("Cd_Usuario"), Integer)
                    Else
                        .CdUsuario = 0
                    End If
                    If DRResultado("Dt_Lembrete") IsNot DBNull.Value Then
                        .DtLembrete = CType(DRResultado("Dt_Lembrete"), Date)
                    Else
                        .DtLembrete = Nothing
                    End If
                    If DRResultado("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CType(DRResultado("Ic_Sincronizado"), Boolean)
                    Else
                        .IcSincronizado = False
                    End If
                    If DRResultado("Nm_Assunto") IsNot DBNull.Value Then
                        .NmAssunto = CType(DRResultado("Nm_Assunto"), String)
                    Else
                        .NmAssunto = String.Empty
                    End If
                    If DRResultado("No_Documento") IsNot DBNull.Value Then
                        .NoDocumento = CType(DRResultado("No_Documento"), Integer)
                    Else
                        .NoDocumento = 0
                    End If
                    If DRResultado("No_TipoDocumento") IsNot DBNull.Value Then
                        .NoTipoDocumento = CType(DRResultado("No_TipoDocumento"), Byte)
                    Else
                        .NoTipoDocumento = 0
                    End If
                    If DRResultado("Te_Lembrete") IsNot DBNull.Value Then
                        .TeLembrete = CType(DRResultado("Te_Lembrete"), String)
                    Else
                        .TeLembrete = String.Empty
                    End If
                    If DRResultado("Nm_Usuario") IsNot DBNull.Value Then
                        .NmUsuario = CType(DRResultado("Nm_Usuario"), String)
                    Else
                        .NmUsuario = String.Empty
                    End If
                    If DRResultado("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CType(DRResultado("No_CheckSum"), Integer)
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ColecaoDePersistencia = lembrete
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DRResultado IsNot Nothing Then DRResultado.Close()
        End Try
        Return ColecaoDePersistencia
    End Function

    ''' <summary>
    ''' Saves only the items whose FoiAtualizado is True; items left unchanged are skipped and never
    ''' receive this BDados. An empty list still creates and completes a scope with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef LembreteBO As List(Of LembreteBO))
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            'Fecha Banco de Dados para mudar o nível da Transação '----------------
            Me.BDados.FecharConexao()
            ' RequiresNew starts a fresh ambient transaction even if the caller is inside one, and
            ' the connection is reopened inside it so the writes below run under this scope.
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Banco de Dados para o Execultar o comado do Banco De Dados ------
                Me.BDados.AbrirConexao()
                For Each item As LembreteBO In LembreteBO
                    ' Each item is bound to this BDados right before its own _salvar, since
                    ' _salvar works through whatever BancoDeDados the item holds.
                    If item.FoiAtualizado Then
                        item.DefinirBDados(Me.BDados)
                        Call item._salvar()
                    End If
                Next
                ' Reached only if every _salvar returned; an exception skips it, and disposing the
                ' scope without Complete rolls back the item writes made under it.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection was reopened inside the scope, so it is closed here whether the scope
            ' completed or not.
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-object version of Salvar; unlike the list overload it does not check FoiAtualizado
    ''' and always calls _salvar.
    ''' </summary>
    Public Sub Salvar(ByRef LembreteBO As LembreteBO)
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            'Fecha Banco de Dados para mudar o nível da Transação '----------------
            Me.BDados.FecharConexao()
            ' Same close, new-scope and reopen sequence as the list overload, so the single write
            ' gets its own RequiresNew scope.
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Banco de Dados para o Execultar o comado do Banco De Dados ------
                Me.BDados.AbrirConexao()
                LembreteBO.DefinirBDados(Me.BDados)
                Call LembreteBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Gated by the "Alterar" name rather than "Incluir"; the returned object is only bound to this
    ''' BDados, and nothing is written until it goes through Incluir or Salvar.
    ''' </summary>
    Public Function Novo() As LembreteBO
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            ' The Finally still runs after this Return, so the connection is closed before the
            ' caller receives the object.
            Return New LembreteBO(Me.BDados)

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs the insert on the plain open connection with no TransactionScope, unlike Salvar and
    ''' Excluir.
    ''' </summary>
    Public Function Incluir(ByRef Lembrete As LembreteBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            Lembrete.DefinirBDados(Me.BDados)
            ' The Integer that _incluir gives back is passed straight to the caller; the
            ' connection is closed afterwards by the Finally.
            Return Lembrete._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Update path with no TransactionScope; it binds the object to this BDados and calls _alterar
    ''' while the connection is open.
    ''' </summary>
    Public Sub Alterar(ByRef Lembrete As LembreteBO)
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Lembrete.DefinirBDados(Me.BDados)
            Call Lembrete._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one RequiresNew scope,
    ''' so a failure on any item stops the loop before scope.Complete runs.
    ''' </summary>
    Public Sub Excluir(ByRef LembreteBO As List(Of LembreteBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            'Fecha Banco de Dados para mudar o nível da Transação '----------------
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Banco de Dados para o Execultar o comado do Banco De Dados ------
                Me.BDados.AbrirConexao()
                ' Every item is rebound to this BDados before _excluir, so objects loaded through
                ' another instance are deleted on this connection.
                For Each item As LembreteBO In LembreteBO
                    item.DefinirBDados(Me.BDados)
                    Call item._excluir()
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
    ''' Single-object delete with the same close, new-scope and reopen sequence as the list
    ''' overload.
    ''' </summary>
    Public Sub Excluir(ByRef LembreteBO As LembreteBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()
            'Verifica se o Usuario tem permissão Para Executar O Metodo
            If Not Me._acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            'Fecha Banco de Dados para mudar o nível da Transação '----------------
            Me.BDados.FecharConexao()
            Using scope As New System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew)
                'Abre Banco de Dados para o Execultar o comado do Banco De Dados ------
                Me.BDados.AbrirConexao()
                LembreteBO.DefinirBDados(Me.BDados)
                Call LembreteBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Looks up the user through Contexto._obterUsuario on the open BDados, then matches the
    ''' operation name exactly: the five listed names give True and any other name throws. For
    ''' example, "Consultar" returns True, while a misspelled "consultar" in lower case falls to
    ''' Case Else.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim IcAcessoPermitido As Boolean = False
        ' Callers must have the connection open before calling, since this lookup goes through
        ' BDados.
        Dim usuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                IcAcessoPermitido = True
            Case "Incluir"
                IcAcessoPermitido = True
            Case "Alterar"
                IcAcessoPermitido = True
            Case "Excluir"
                IcAcessoPermitido = True
            Case "Impremir"
                IcAcessoPermitido = True
            ' The thrown message carries the method name, so a typo in a caller's string shows up
            ' here at run time rather than at compile time.
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return IcAcessoPermitido
    End Function


End Class
