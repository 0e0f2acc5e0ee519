Imports System.Transactions
Imports BriviLio.Valor.Comum.Enumerador
Imports BriviLio.Valor.Comum
''' <summary>
''' Business facade for generated CNAB 240 file records. Public methods open and close the
''' connection themselves, while the Friend _consultar and _obter expect the caller to have BDados
''' open already.
''' </summary>
Public Class ArquivoCNAB240BP
    '** campos locais para automatizaç Propriedades
    Dim _BDados As BancoDeDados
    Dim _usuarioVO As UsuarioVO

    '// Propriedades da classe de Fachada
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Sub New()
        ' Building without a module is refused, so an instance must come from one of the two
        ' constructors below.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ArquivoCNAB240BP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados for that same module. The user passed in is kept as
    ''' given and later handed to the permission lookup.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        'Cria o Banco De dados
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PDV, "")
            Case Comum.Enumerador.ModuloSistema.PMS
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PMS, "")
            Case Comum.Enumerador.ModuloSistema.DFe
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.DFe, "")
            Case Comum.Enumerador.ModuloSistema.SindicatoNET
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SindicatoNET, "")
            Case Comum.Enumerador.ModuloSistema.Escola
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Escola, "")
            Case Comum.Enumerador.ModuloSistema.Postos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Postos, "")
            Case Comum.Enumerador.ModuloSistema.SineET
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SineET, "")
            Case Comum.Enumerador.ModuloSistema.Cooperativa
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Cooperativa, "")
            Case Comum.Enumerador.ModuloSistema.Vendedor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Vendedor, "")
            Case Comum.Enumerador.ModuloSistema.bit1
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.bit1, "")
        End Select
        '//Define o o usuário      
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Shares a BancoDeDados the caller already holds, so both objects work on the same instance.
    ''' Every public method here calls FecharConexao on that shared object in its Finally.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub 'utilizar quando já se tem o banco de dados

    'Define o tipo do Evento serácriado um Evento para cada Metodo da interface
    Delegate Sub AndamentoArquivoCNAB240EventHandler(ByVal DsAndamento As String)
    'Define o evento que vai reportar o andamento
    Public Event AndamentoArquivoCNAB240 As AndamentoArquivoCNAB240EventHandler

#Region "Consultar"
    ''' <summary>
    ''' Returns every row the DAL yields for the two filters, which are passed through unchanged.
    ''' With no match the list is empty, never Nothing. The permission check comes after opening the
    ''' connection because _acessoPermitido reads the user through BDados.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdArquivoCNAB240 As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ArquivoCNAB240BO)
        'Instância da Classe DAL
        Dim DalArquivoCNAB240 As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL
        Dim rsArquivoCNAB240 As Common.DbDataReader = Nothing

        'inicializa a lista como uma nova instância
        Dim _Lista As List(Of ArquivoCNAB240BO) = New List(Of ArquivoCNAB240BO)

        Try
            'Abre a conexão com o Banco de Dados
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Consultar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            '//retornar o datareader
            rsArquivoCNAB240 = DalArquivoCNAB240._consultar(BDados, CdArquivoCNAB240, CdPessoaUsuaria)

            While rsArquivoCNAB240.Read
                '//Adiciona os valores na lista de
                Dim _ArquivoCNAB240 As ArquivoCNAB240BO = New ArquivoCNAB240BO(BDados)
                With _ArquivoCNAB240
                    ' A NULL column becomes 0, False or -1 below instead of reaching the property.
                    ' The same mapping is repeated in Obter, _consultar and _obter, so any change
                    ' has to be made in all four.
                    If rsArquivoCNAB240.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rsArquivoCNAB240.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_ArquivoCNAB240") IsNot DBNull.Value Then
                        .CdArquivoCNAB240 = rsArquivoCNAB240.Item("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rsArquivoCNAB240.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rsArquivoCNAB240.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rsArquivoCNAB240.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240") IsNot DBNull.Value Then
                        .DtGeracaoArquivoCNAB240 = rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240")
                    Else
                        ' CDate(Nothing) is the Date default, 1/1/0001 00:00:00, so a NULL
                        ' generation date reads as Date.MinValue.
                        .DtGeracaoArquivoCNAB240 = CDate(Nothing)
                    End If
                    If rsArquivoCNAB240.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rsArquivoCNAB240.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rsArquivoCNAB240.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = rsArquivoCNAB240.Item("No_BDFezAtualizacao")
                    Else
                        ' NULL here becomes -1, not 0 like the other numbers, so -1 and 0 are
                        ' distinct results: -1 marks a NULL column.
                        .NoBDFezAtualizacao = -1
                    End If
                    If rsArquivoCNAB240.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rsArquivoCNAB240.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _Lista.Add(_ArquivoCNAB240)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados 
            BDados.FecharConexao()
            '//Fecha o Cursor caso não tenha sido fechado
            If rsArquivoCNAB240 IsNot Nothing Then rsArquivoCNAB240.Close()
        End Try

        Return _Lista
    End Function

#End Region
#Region "Obter"
    ''' <summary>
    ''' Reads only the first row the DAL returns and returns Nothing when there is none, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Function Obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As ArquivoCNAB240BO
        'Aqui valida se a ArquivoCNAB240 tem a chave com valor
        If (CdArquivoCNAB240 = 0 And CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ArquivoCNAB240, não foi informado o código para pesquisa")
        End If
        'Instância da Classe DAL
        Dim DalArquivoCNAB240 As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL
        Dim rsArquivoCNAB240 As Common.DbDataReader = Nothing
        'inicializa a lista como uma nova instância
        Dim _ArquivoCNAB240 As ArquivoCNAB240BO = Nothing
        Try
            'Abre a conexão com o Banco de Dados
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Consultar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            '//retornar o datareader
            rsArquivoCNAB240 = DalArquivoCNAB240._obter(BDados, CdArquivoCNAB240, CdPessoaUsuaria)
            '//Lê a informação da ArquivoCNAB240
            If rsArquivoCNAB240.Read = True Then
                '//Adiciona os valores na lista de
                Dim _Lido As ArquivoCNAB240BO = New ArquivoCNAB240BO(BDados)
                With _Lido
                    If rsArquivoCNAB240.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rsArquivoCNAB240.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_ArquivoCNAB240") IsNot DBNull.Value Then
                        .CdArquivoCNAB240 = rsArquivoCNAB240.Item("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rsArquivoCNAB240.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rsArquivoCNAB240.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rsArquivoCNAB240.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240") IsNot DBNull.Value Then
                        .DtGeracaoArquivoCNAB240 = rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240")
                    Else
                        .DtGeracaoArquivoCNAB240 = CDate(Nothing)
                    End If
                    If rsArquivoCNAB240.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rsArquivoCNAB240.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rsArquivoCNAB240.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = rsArquivoCNAB240.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If rsArquivoCNAB240.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rsArquivoCNAB240.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _ArquivoCNAB240 = _Lido
            End If
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados 
            BDados.FecharConexao()
            '//Fecha o Cursor caso não tenha sido fechado
            If rsArquivoCNAB240 IsNot Nothing Then rsArquivoCNAB240.Close()
        End Try

        Return _ArquivoCNAB240
    End Function

#End Region
#Region "Consultar Friend"
    ''' <summary>
    ''' Same as Consultar but without opening or closing the connection, for use inside another
    ''' operation that already has BDados open. Only the reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdArquivoCNAB240 As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0) As List(Of ArquivoCNAB240BO)
        'Instância da Classe DAL
        Dim DalArquivoCNAB240 As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL
        Dim rsArquivoCNAB240 As Common.DbDataReader = Nothing

        'inicializa a lista como uma nova instância
        Dim _Lista As List(Of ArquivoCNAB240BO) = New List(Of ArquivoCNAB240BO)

        Try
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Consultar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            '//retornar o datareader
            rsArquivoCNAB240 = DalArquivoCNAB240._consultar(BDados, CdArquivoCNAB240, CdPessoaUsuaria)

            While rsArquivoCNAB240.Read
                '//Adiciona os valores na lista
                Dim _ArquivoCNAB240 As ArquivoCNAB240BO = New ArquivoCNAB240BO(BDados)
                With _ArquivoCNAB240
                    If rsArquivoCNAB240.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rsArquivoCNAB240.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_ArquivoCNAB240") IsNot DBNull.Value Then
                        .CdArquivoCNAB240 = rsArquivoCNAB240.Item("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rsArquivoCNAB240.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rsArquivoCNAB240.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rsArquivoCNAB240.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240") IsNot DBNull.Value Then
                        .DtGeracaoArquivoCNAB240 = rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240")
                    Else
                        .DtGeracaoArquivoCNAB240 = CDate(Nothing)
                    End If
                    If rsArquivoCNAB240.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rsArquivoCNAB240.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rsArquivoCNAB240.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = rsArquivoCNAB240.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If rsArquivoCNAB240.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rsArquivoCNAB240.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _Lista.Add(_ArquivoCNAB240)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            '//Fecha o Cursor caso não tenha sido fechado
            If rsArquivoCNAB240 IsNot Nothing Then rsArquivoCNAB240.Close()
        End Try

        Return _Lista
    End Function

#End Region
#Region "Obter Friend"
    ''' <summary>
    ''' Same as Obter but without touching the connection. The caller must have BDados open, and
    ''' Nothing comes back when no row matches.
    ''' </summary>
    Friend Function _obter(ByRef CdArquivoCNAB240 As Integer, ByRef CdPessoaUsuaria As Integer) As ArquivoCNAB240BO
        'Aqui valida se a ArquivoCNAB240 tem a chave com valor
        If (CdArquivoCNAB240 = 0 And CdPessoaUsuaria = 0) Then
            Throw New Exception("Erro na consulta da ArquivoCNAB240, não foi informado o código para pesquisa")
        End If
        'Instância da Classe DAL
        Dim DalArquivoCNAB240 As IArquivoCNAB240DAL = FabricaDeDados.FabricarArquivoCNAB240DAL
        Dim rsArquivoCNAB240 As Common.DbDataReader = Nothing
        'inicializa a lista como uma nova instância
        Dim _ArquivoCNAB240 As ArquivoCNAB240BO = Nothing
        Try
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Consultar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            '//retornar o datareader
            rsArquivoCNAB240 = DalArquivoCNAB240._obter(BDados, CdArquivoCNAB240, CdPessoaUsuaria)
            '//Lê a informação da ArquivoCNAB240
            If rsArquivoCNAB240.Read = True Then
                '//Adiciona os valores na lista de
                Dim _Lido As ArquivoCNAB240BO = New ArquivoCNAB240BO(BDados)
                With _Lido
                    If rsArquivoCNAB240.Item("Cd_Agencia") IsNot DBNull.Value Then
                        .CdAgencia = rsArquivoCNAB240.Item("Cd_Agencia")
                    Else
                        .CdAgencia = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_ArquivoCNAB240") IsNot DBNull.Value Then
                        .CdArquivoCNAB240 = rsArquivoCNAB240.Item("Cd_ArquivoCNAB240")
                    Else
                        .CdArquivoCNAB240 = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Banco") IsNot DBNull.Value Then
                        .CdBanco = rsArquivoCNAB240.Item("Cd_Banco")
                    Else
                        .CdBanco = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_Conta") IsNot DBNull.Value Then
                        .CdConta = rsArquivoCNAB240.Item("Cd_Conta")
                    Else
                        .CdConta = 0
                    End If
                    If rsArquivoCNAB240.Item("Cd_PessoaUsuaria") IsNot DBNull.Value Then
                        .CdPessoaUsuaria = rsArquivoCNAB240.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = 0
                    End If
                    If rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240") IsNot DBNull.Value Then
                        .DtGeracaoArquivoCNAB240 = rsArquivoCNAB240.Item("Dt_GeracaoArquivoCNAB240")
                    Else
                        .DtGeracaoArquivoCNAB240 = CDate(Nothing)
                    End If
                    If rsArquivoCNAB240.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = rsArquivoCNAB240.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If rsArquivoCNAB240.Item("No_BDFezAtualizacao") IsNot DBNull.Value Then
                        .NoBDFezAtualizacao = rsArquivoCNAB240.Item("No_BDFezAtualizacao")
                    Else
                        .NoBDFezAtualizacao = -1
                    End If
                    If rsArquivoCNAB240.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = rsArquivoCNAB240.Item("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                _ArquivoCNAB240 = _Lido
            End If
        Catch ex As Exception
            Throw ex
        Finally
            '//Fecha o Cursor caso não tenha sido fechado
            If rsArquivoCNAB240 IsNot Nothing Then rsArquivoCNAB240.Close()
        End Try

        Return _ArquivoCNAB240
    End Function

#End Region

#Region "Salvar"
    Public Sub Salvar(ByRef ArquivoCNAB240BO As List(Of ArquivoCNAB240BO))
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Alterar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed here and opened again inside the scope, so it is opened
            ' while the transaction is ambient. An ADO.NET connection enlists only in the
            ' transaction current when it opens, so one left open from the permission check would
            ' run outside it.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has one. A
            ' rollback in the caller does not undo the saves committed here, and a failure here
            ' does not doom the caller's transaction.
            Using _Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each _item In ArquivoCNAB240BO
                    ' Only items flagged FoiAtualizado are written. An empty list, or one with no
                    ' changed item, still opens the scope and completes it with nothing saved.
                    If _item.FoiAtualizado = True Then
                        ' Each item is rebound to this instance's BancoDeDados so it works on the
                        ' connection opened inside the scope, not on the one it was built with.
                        _item.DefinirBDados(BDados)
                        _item._salvar()
                    End If
                Next
                ' Complete is the last step inside the scope. If any item's _salvar throws, this
                ' line is never reached and disposing the scope rolls back every item saved before
                ' it, so the list is saved all or nothing.
                _Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Salvar(ByRef ArquivoCNAB240BO As ArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Alterar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' Same close-and-reopen as the list overload, so the single save also runs on a
            ' connection opened inside its own RequiresNew transaction.
            BDados.FecharConexao()
            Using _Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ArquivoCNAB240BO.DefinirBDados(BDados)
                ArquivoCNAB240BO._salvar()
                _Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Novo"
    ''' <summary>
    ''' Creating a blank record is gated by the "Alterar" permission, not "Incluir". The returned
    ''' object keeps a reference to BDados, whose connection is closed again in Finally before the
    ''' caller receives it.
    ''' </summary>
    Public Function Novo() As ArquivoCNAB240BO
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Alterar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ArquivoCNAB240BO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Incluir"
    Public Function Incluir(ByRef ArquivoCNAB240 As ArquivoCNAB240BO) As Integer
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Incluir") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Runs on the plain connection with no TransactionScope, unlike Salvar and Excluir.
            ' The number returned is whatever _incluir returns.
            ArquivoCNAB240.DefinirBDados(BDados)
            Return ArquivoCNAB240._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Function
#End Region
#Region "Alterar"
    Public Sub Alterar(ByRef ArquivoCNAB240 As ArquivoCNAB240BO)
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Alterar") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ArquivoCNAB240.DefinirBDados(BDados)
            ' No transaction here either, so the single _alterar is the only write and is not
            ' grouped with anything else.
            ArquivoCNAB240._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Excluir"
    Public Sub Excluir(ByRef ArquivoCNAB240BO As List(Of ArquivoCNAB240BO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Excluir") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using _Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' Unlike Salvar, every item is deleted whether or not it was changed. One failing
                ' _excluir leaves Complete unreached and rolls back the deletes done before it.
                For Each _item In ArquivoCNAB240BO
                    _item.DefinirBDados(BDados)
                    _item._excluir()
                Next
                _Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Sub

    Public Sub Excluir(ByRef ArquivoCNAB240BO As ArquivoCNAB240BO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            '////Verifica as permissões do usuário 
            If Me._acessoPermitido("Excluir") = False Then
                'Gera uma exceção para o usuário
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            ' Same close-and-reopen as the list overload, so the delete runs on a connection
            ' opened inside the scope.
            BDados.FecharConexao()
            Using _Trans As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ArquivoCNAB240BO.DefinirBDados(BDados)
                ArquivoCNAB240BO._excluir()
                _Trans.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conxão com o Banco de Dados
            BDados.FecharConexao()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Maps an operation name to a permission. Each of the five known names returns True, and any
    ''' other name throws. The strings passed by callers must therefore match these cases exactly,
    ''' including letter case under the default binary comparison.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim retorno As Boolean = False

        'Obtem o usuário pelo contexto através do banco de dados esse é obtido pela fachada
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                '//retorna verdadeiro pois usuário já logou no contexto se não passou por aqui nem chega
                retorno = True
            Case "Incluir"
                'Como não há validação de permissão por usuário retorna Verdadeiro
                retorno = True
            Case "Alterar"
                'Como não há validação de permissão por usuário retorna Verdadeiro
                retorno = True
            Case "Excluir"
                'Como não há validação de permissão por usuário retorna Verdadeiro
                retorno = True
            Case "Imprimir"
                'Como não há validação de permissão por usuário retorna Verdadeiro
                retorno = True
            ' A misspelled operation name lands here and raises ErroGenericoException rather than
            ' returning False.
            Case Else
                'Lança um erro genérico caso o método desejado não exista mais na gestão de permissões
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select
        Return retorno
    End Function

End Class
