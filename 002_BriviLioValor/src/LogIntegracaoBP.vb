' Business-layer access to integration log records: it reads them through the data-access object
' built by FabricaDeDados and maps each row into a LogIntegracaoBO, and it saves, includes, alters
' and deletes them by handing that same connection to each business object. One BancoDeDados
' instance, held by this object, is shared by every call and by every LogIntegracaoBO it creates
' or binds. Public methods open the connection, run the access check with an operation name, do
' the work and close the connection in Finally. The Friend read methods leave opening and closing
' to their caller. Batch and single saves and deletes close the connection after the access check
' and reopen it inside a new TransactionScope, so their writes commit together or not at all.
Imports BriviLio.Valor.Comum.Enumerador
Imports System.Transactions

Public Class LogIntegracaoBP

    ''' <summary>
    ''' Objeto de conexão com o banco de dados
    ''' </summary>
    ''' <remarks></remarks>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' Session user handed to Contexto._obterUsuario each time an access check runs.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Construtor obriga a passar o Sistema Origem
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Always throws, so no instance can exist without a module or an existing connection.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe LogIntegracaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Construtor passando informar o Sistema do usuário
    ''' </summary>
    ''' <param name="NoModuloSistema">Código do sistema que pertence a classe Enumerador.ModuloSistema;</param>
    ''' <param name="UsuarioVO">Usuário da Sessão</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef NoModuloSistema As ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Each listed module gets its own BancoDeDados, always with an empty second argument; a
        ' module value not listed here leaves _BDados as Nothing, and the first AbrirConexao on
        ' BDados would then fail with a null reference.
        Select Case NoModuloSistema
            Case ModuloSistema.Academico : Me._BDados = New BancoDeDados(ModuloSistema.Academico, "")
            Case ModuloSistema.Compartilhado : Me._BDados = New BancoDeDados(ModuloSistema.Compartilhado, "")
            Case ModuloSistema.Financeiro : Me._BDados = New BancoDeDados(ModuloSistema.Financeiro, "")
            Case ModuloSistema.Vestibular : Me._BDados = New BancoDeDados(ModuloSistema.Vestibular, "")
            Case ModuloSistema.RecursosHumanos : Me._BDados = New BancoDeDados(ModuloSistema.RecursosHumanos, "")
            Case ModuloSistema.IntegracaoValor : Me._BDados = New BancoDeDados(ModuloSistema.IntegracaoValor, "")
            Case ModuloSistema.NotaFiscal : Me._BDados = New BancoDeDados(ModuloSistema.NotaFiscal, "")
            Case ModuloSistema.ECommerce : Me._BDados = New BancoDeDados(ModuloSistema.ECommerce, "")
            Case ModuloSistema.OperadoraCartao : Me._BDados = New BancoDeDados(ModuloSistema.OperadoraCartao, "")
            Case ModuloSistema.Comissao : Me._BDados = New BancoDeDados(ModuloSistema.Comissao, "")

        End Select
        ' The user is stored whichever branch, if any, ran above.
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Construtor para forçar a inicialização no Facade de Processar.
    ''' </summary>
    ''' <param name="BDados">Instância do Banco de Dados</param>
    ''' <remarks></remarks>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        ' Reuses the caller's BancoDeDados instead of building one from a module, so this object
        ' and the caller work through the same connection object.
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' IdIntegracao defaults to 0 and is passed unchanged to the data-access _consultar; the result
    ''' is an empty list when the reader returns no rows.
    ''' </summary>
    Public Function Consultar(Optional IdIntegracao As Integer = 0) As List(Of LogIntegracaoBO)
        Dim ILogIntegracaoDAL As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL
        Dim ResultadoReader As Common.DbDataReader = Nothing
        Dim x As New List(Of LogIntegracaoBO)
        Try
            ' The connection is opened before the access check because _acessoPermitido loads the
            ' user through Contexto with this same BDados.
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Consultar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ResultadoReader = ILogIntegracaoDAL._consultar(Me.BDados, IdIntegracao)

            ' Every row becomes a new LogIntegracaoBO bound to this BDados, so later saves from
            ' that object use the same connection.
            While ResultadoReader.Read
                Dim LogIntegracaoBOAux As New LogIntegracaoBO(Me.BDados)
                With LogIntegracaoBOAux
                    ' DBNull columns are replaced rather than stored: strings become String.Empty,
                    ' integers become 0 and Hr_Sincronizacao becomes CDate(Nothing), the default
                    ' Date value, so callers never see DBNull in the business object.
                    If ResultadoReader("Ds_Chave") IsNot DBNull.Value Then .DsChave = CType(ResultadoReader("Ds_Chave"), String) Else .DsChave = String.Empty
                    If ResultadoReader("Ds_Evento") IsNot DBNull.Value Then .DsEvento = CType(ResultadoReader("Ds_Evento"), String) Else .DsEvento = String.Empty
                    If ResultadoReader("Hr_Sincronizacao") IsNot DBNull.Value Then .HrSincronizacao = CType(ResultadoReader("Hr_Sincronizacao"), Date) Else .HrSincronizacao = CDate(Nothing)
                    If ResultadoReader("Id_Integracao") IsNot DBNull.Value Then .IdIntegracao = CType(ResultadoReader("Id_Integracao"), Integer) Else .IdIntegracao = 0
                    If ResultadoReader("Nm_Tabela") IsNot DBNull.Value Then .NmTabela = CType(ResultadoReader("Nm_Tabela"), String) Else .NmTabela = String.Empty
                    If ResultadoReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(ResultadoReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                x.Add(LogIntegracaoBOAux)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the access
            ' check or the reader throws.
            Me.BDados.FecharConexao()
            If ResultadoReader IsNot Nothing Then ResultadoReader.Close()
        End Try
        Return x
    End Function

    ''' <summary>
    ''' A zero id is rejected before any connection is opened; the method returns Nothing when the
    ''' data-access _obter yields no row.
    ''' </summary>
    Public Function Obter(ByRef IdIntegracao As Integer) As LogIntegracaoBO
        If IdIntegracao = 0 Then Throw New Exception("Erro na consulta da LogIntegracao, não foi informado o código para pesquisa")
        Dim ILogIntegracaoDAL As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL
        Dim ResultadoReader As Common.DbDataReader
        Dim Retorno As LogIntegracaoBO = Nothing
        Try

            Me.BDados.AbrirConexao()

            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Consultar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ResultadoReader = ILogIntegracaoDAL._obter(Me.BDados, IdIntegracao)

            ' Only the first row is read; any further rows from the reader are ignored.
            If ResultadoReader.Read Then
                Dim x As New LogIntegracaoBO(Me.BDados)
                With x
                    If ResultadoReader("Ds_Chave") IsNot DBNull.Value Then .DsChave = CType(ResultadoReader("Ds_Chave"), String) Else .DsChave = String.Empty
                    If ResultadoReader("Ds_Evento") IsNot DBNull.Value Then .DsEvento = CType(ResultadoReader("Ds_Evento"), String) Else .DsEvento = String.Empty
                    If ResultadoReader("Hr_Sincronizacao") IsNot DBNull.Value Then .HrSincronizacao = CType(ResultadoReader("Hr_Sincronizacao"), Date) Else .HrSincronizacao = CDate(Nothing)
                    If ResultadoReader("Id_Integracao") IsNot DBNull.Value Then .IdIntegracao = CType(ResultadoReader("Id_Integracao"), Integer) Else .IdIntegracao = 0
                    If ResultadoReader("Nm_Tabela") IsNot DBNull.Value Then .NmTabela = CType(ResultadoReader("Nm_Tabela"), String) Else .NmTabela = String.Empty
                    If ResultadoReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(ResultadoReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                Retorno = x
            End If
        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the connection whether or not a row was found.
            Me.BDados.FecharConexao()
            If ResultadoReader IsNot Nothing Then ResultadoReader.Close()

        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Função que sempre carrega todos os registros;
    ''' </summary>
    ''' <returns>Todos os registros da Tabela</returns>
    Friend Function _consultar(Optional IdIntegracao As Integer = 0) As List(Of LogIntegracaoBO)
        ' Same mapping as Consultar, but the connection is neither opened nor closed here, so the
        ' caller that owns BDados must already have it open and is responsible for closing it.
        Dim ILogIntegracaoDAL As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL
        Dim ResultadoReader As Common.DbDataReader = Nothing
        Dim x As New List(Of LogIntegracaoBO)
        Try
            Dim Autorizado As Boolean
            Autorizado = _acessoPermitido("Consultar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ResultadoReader = ILogIntegracaoDAL._consultar(Me.BDados, IdIntegracao)

            While ResultadoReader.Read
                Dim LogIntegracaoBOAux As New LogIntegracaoBO(Me.BDados)
                With LogIntegracaoBOAux
                    If ResultadoReader("Ds_Chave") IsNot DBNull.Value Then .DsChave = CType(ResultadoReader("Ds_Chave"), String) Else .DsChave = String.Empty
                    If ResultadoReader("Ds_Evento") IsNot DBNull.Value Then .DsEvento = CType(ResultadoReader("Ds_Evento"), String) Else .DsEvento = String.Empty
                    If ResultadoReader("Hr_Sincronizacao") IsNot DBNull.Value Then .HrSincronizacao = CType(ResultadoReader("Hr_Sincronizacao"), Date) Else .HrSincronizacao = CDate(Nothing)
                    If ResultadoReader("Id_Integracao") IsNot DBNull.Value Then .IdIntegracao = CType(ResultadoReader("Id_Integracao"), Integer) Else .IdIntegracao = 0
                    If ResultadoReader("Nm_Tabela") IsNot DBNull.Value Then .NmTabela = CType(ResultadoReader("Nm_Tabela"), String) Else .NmTabela = String.Empty
                    If ResultadoReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(ResultadoReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                x.Add(LogIntegracaoBOAux)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays in the state the caller left it.
            If ResultadoReader IsNot Nothing Then ResultadoReader.Close()
        End Try
        Return x
    End Function

    ''' <summary>
    ''' Same rules as Obter (zero id rejected, Nothing when no row), but without opening or closing
    ''' the connection, which the caller must manage.
    ''' </summary>
    Friend Function _obter(ByRef IdIntegracao As Integer) As LogIntegracaoBO
        If IdIntegracao = 0 Then Throw New Exception("Erro na consulta da LogIntegracao, não foi informado o código para pesquisa")
        Dim ILogIntegracaoDAL As ILogIntegracaoDAL = FabricaDeDados.FabricarLogIntegracaoDAL
        Dim ResultadoReader As Common.DbDataReader
        Dim Retorno As LogIntegracaoBO = Nothing
        Try
            Dim Autorizado As Boolean
            Autorizado = _acessoPermitido("Consultar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            ResultadoReader = ILogIntegracaoDAL._obter(Me.BDados, IdIntegracao)

            If ResultadoReader.Read Then
                Dim x As New LogIntegracaoBO(Me.BDados)
                With x
                    If ResultadoReader("Ds_Chave") IsNot DBNull.Value Then .DsChave = CType(ResultadoReader("Ds_Chave"), String) Else .DsChave = String.Empty
                    If ResultadoReader("Ds_Evento") IsNot DBNull.Value Then .DsEvento = CType(ResultadoReader("Ds_Evento"), String) Else .DsEvento = String.Empty
                    If ResultadoReader("Hr_Sincronizacao") IsNot DBNull.Value Then .HrSincronizacao = CType(ResultadoReader("Hr_Sincronizacao"), Date) Else .HrSincronizacao = CDate(Nothing)
                    If ResultadoReader("Id_Integracao") IsNot DBNull.Value Then .IdIntegracao = CType(ResultadoReader("Id_Integracao"), Integer) Else .IdIntegracao = 0
                    If ResultadoReader("Nm_Tabela") IsNot DBNull.Value Then .NmTabela = CType(ResultadoReader("Nm_Tabela"), String) Else .NmTabela = String.Empty
                    If ResultadoReader("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(ResultadoReader("No_CheckSum"), Integer) Else .NoCheckSum = 0
                End With
                Retorno = x
            End If
        Catch ex As Exception

            Throw ex

        Finally

            ' Closes the reader only, leaving the caller's connection open.
            If ResultadoReader IsNot Nothing Then ResultadoReader.Close()

        End Try
        Return Retorno
    End Function

    ''' <summary>
    ''' Saves a batch inside one new transaction; the permission checked for saving is "Alterar".
    ''' </summary>
    Public Sub Salvar(ByRef LogIntegracaoBO As List(Of LogIntegracaoBO))
        Try
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Alterar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection is closed here so that it is reopened inside the TransactionScope and
            ' enlists in that new transaction instead of running outside it.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a transaction independent of any ambient one the caller may have,
            ' so this batch commits or rolls back on its own.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                For Each x As LogIntegracaoBO In LogIntegracaoBO
                    ' Only items whose FoiAtualizado returns True are written; unchanged items are
                    ' skipped, and an empty list or a list with no changes completes the scope
                    ' with no writes.
                    If x.FoiAtualizado() Then
                        ' Binds the item to this connection before _salvar, so the write runs on
                        ' the connection enlisted in the scope.
                        x.DefinirBDados(Me.BDados)
                        x._salvar()
                    End If
                Next
                ' Reached only when every _salvar succeeded; if any throws, the Using disposes the
                ' scope without Complete and all writes of the batch are rolled back.
                transacao.Complete()
            End Using
        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, the object is always saved, with no FoiAtualizado check, still
    ''' inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef LogIntegracaoBO As LogIntegracaoBO)
        Try
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Alterar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.
            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")


            Me.BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                LogIntegracaoBO.DefinirBDados(Me.BDados)
                ' An exception here skips Complete, so the scope is disposed without committing
                ' and the save is rolled back.
                LogIntegracaoBO._salvar()


                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission; the returned object is bound to BDados, but the
    ''' connection is already closed by Finally when the caller receives it.
    ''' </summary>
    Public Function Novo() As LogIntegracaoBO
        Try
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Alterar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.

            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New LogIntegracaoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever _incluir returns; no TransactionScope is opened, so the write runs directly
    ''' on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef LogIntegracao As LogIntegracaoBO) As Integer
        Try
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Incluir") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.

            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            LogIntegracao.DefinirBDados(Me.BDados)
            Return LogIntegracao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs a single _alterar on the connection opened here without a TransactionScope, unlike
    ''' Salvar.
    ''' </summary>
    Public Sub Alterar(ByRef LogIntegracao As LogIntegracaoBO)
        Try
            Me.BDados.AbrirConexao()
            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Alterar") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.

            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            LogIntegracao.DefinirBDados(Me.BDados)
            LogIntegracao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Every item in the list is deleted, with no FoiAtualizado filter, inside one new transaction
    ''' so a failure on any item rolls back the deletions already made in the batch.
    ''' </summary>
    Public Sub Excluir(ByRef LogIntegracaoBO As List(Of LogIntegracaoBO), Optional IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            Dim Autorizado As Boolean
            Autorizado = Me._acessoPermitido("Excluir") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.

            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            ' Closed before the scope and reopened inside it so the deletions enlist in the new
            ' transaction.
            Me.BDados.FecharConexao()
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()
                For Each c As LogIntegracaoBO In LogIntegracaoBO
                    c.DefinirBDados(Me.BDados)
                    c._excluir()
                Next
                transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one object in its own new transaction, following the same close-then-reopen order as
    ''' the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef LogIntegracaoBO As LogIntegracaoBO, Optional IcSincronizando As Boolean = False)

        Try
            Me.BDados.AbrirConexao()

            Dim Autorizado As Boolean = Me._acessoPermitido("Excluir") 'Chamar sempre esta função com o nome do método para verificar se o usuário da sessão pode executá-la.

            If Autorizado = False Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()
                LogIntegracaoBO.DefinirBDados(Me.BDados)
                ' If _excluir throws, Complete is never reached and the deletion is rolled back
                ' when the scope is disposed.
                LogIntegracaoBO._excluir()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

#Region "Eventos"

    Public Event AndamentoLogIntegracao(DsAndamento As String)
#End Region

#Region "Verificação de Acesso"
    ''' <summary>
    ''' Loads the session user through Contexto with this BDados, so public callers open the
    ''' connection first; the operation name alone decides the result.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim Retorno As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        ' Each of the five known names returns True; any other name throws instead of returning
        ' False, so a caller passing, for example, "Salvar" gets an exception rather than a
        ' refusal.
        Select Case dsMetodo
            Case "Consultar"
                Retorno = True
            Case "Incluir"
                Retorno = True
            Case "Alterar"
                Retorno = True
            Case "Excluir"
                Retorno = True
            Case "Imprimir"
                Retorno = True
            Case Else
                ' With dsMetodo "Salvar", the message ends with "modulo  : Salvar procure o
                ' suporte técnico".
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return Retorno
    End Function
#End Region

End Class
