' Business layer for TEF receipt parameter records: it reads rows through a data-access object
' from FabricaDeDados and turns each row into a ParametroRecebimentoTEFBO, and it sends saves,
' inserts, updates and deletes to the BO objects themselves. Every query and write first passes
' through _acessoPermitido, which loads the user through Contexto with the shared BancoDeDados.
' Public methods open the connection themselves and close it in Finally. The Friend underscore
' methods expect the caller to own an already open connection. List saves, list deletes and single
' saves and deletes run inside a new TransactionScope, so all of the rows in one call are
' committed together or none are.
Imports System.Transactions
Public Class ParametroRecebimentoTEFBP
    ''' <summary>
    ''' One connection holder shared by every DAL call and bound into each BO this class creates or
    ''' saves, so all reads and writes from one instance go through it.
    ''' </summary>
    Private _BDados As BancoDeDados
    Private _usuarioVO As Comum.UsuarioVO

#Region " Construtores "

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module number or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroRecebimentoTEFBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Only module numbers 1 to 5, 11 and 16 to 19 create a BancoDeDados, and every branch
        ' passes the same arguments; any other value leaves _BDados as Nothing while the user is
        ' still stored.
        Select Case NoModuloSistema
            Case 1 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 2 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 3 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 4 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 5 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 11 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 16 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 17 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 18 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
            Case 19 : Me._BDados = New BancoDeDados(NoModuloSistema, "")
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Lets other business classes in the assembly share their own BancoDeDados, so the underscore
    ''' methods below can run on a connection and transaction that the caller has already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
#End Region

#Region " Propriedades "

#Region " PropriedadesPublica - Somente Leitura "

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

#End Region

#End Region

#Region " Eventos "

    Public Event AndamentoParametroRecebimentoTEF(ByVal DsAndamento As String)

#End Region

#Region " Metodos "

    ''' <summary>
    ''' The optional filters keep their defaults of 0 and empty strings and go to the DAL unchanged;
    ''' the result is a new list, which is empty when no row matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdTipoRecebimento As Byte = 0,
                              Optional ByVal NmAdquirente As String = "",
                              Optional ByVal NmBandeira As String = "") As List(Of ParametroRecebimentoTEFBO)
        Dim ParametroRecebimentoTEFDAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim dtr As System.Data.Common.DbDataReader = Nothing
        Dim x As New List(Of ParametroRecebimentoTEFBO)()
        Try
            BDados.AbrirConexao()
            ' The permission check runs after AbrirConexao because _acessoPermitido reads the user
            ' from the database through BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtr = ParametroRecebimentoTEFDAL._consultar(BDados, CdPessoaUsuaria, CdTipoRecebimento, NmAdquirente, NmBandeira)
            ' Each row becomes a new BO bound to BDados, and a null column becomes a default
            ' value; for example, a row with Cd_TipoRecebimento 3 and a null Nm_Bandeira gives
            ' CdTipoRecebimento 3 and NmBandeira "".
            While dtr.Read
                Dim ParametroRecebimentoTEFLocal As New ParametroRecebimentoTEFBO(BDados)
                With ParametroRecebimentoTEFLocal
                    'Não alterar a ordem dos tratamentos sem validar compatibilidades !! IcSincronizado vem depois do box CdTipoRecebimento
                    If dtr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtr("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = dtr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
                    If dtr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtr("Nm_Adquirente") IsNot DBNull.Value Then .NmAdquirente = dtr("Nm_Adquirente") Else .NmAdquirente = String.Empty
                    If dtr("Nm_Bandeira") IsNot DBNull.Value Then .NmBandeira = dtr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    ' A null update-origin column maps to -1 and not to 0, unlike the other
                    ' numeric fields.
                    If dtr("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = dtr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If dtr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtr("No_CheckSum") Else .NoCheckSum = 0
                End With
                x.Add(ParametroRecebimentoTEFLocal)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is closed even when the mapping
            ' loop throws; the list is returned only when no exception occurred.
            BDados.FecharConexao()
            If dtr IsNot Nothing Then
                dtr.Close()
            End If
        End Try
        Return x
    End Function

    ''' <summary>
    ''' Reads at most one record by user code, acquirer name and brand name, and opens and closes
    ''' its own connection.
    ''' </summary>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef NmAdquirente As String,
                           ByRef NmBandeira As String) As ParametroRecebimentoTEFBO
        ' And evaluates all three tests and throws only when every key is empty; for example, 0,
        ' "X" and "" passes and goes on to the DAL.
        If CdPessoaUsuaria = 0 And NmAdquirente = String.Empty And NmBandeira = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroRecebimentoTEF, não foi informado o código para pesquisa")
        End If
        Dim ParametroRecebimentoTEFDAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim dtr As System.Data.Common.DbDataReader = Nothing
        Dim objLocal As ParametroRecebimentoTEFBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dtr = ParametroRecebimentoTEFDAL._obter(BDados, CdPessoaUsuaria, NmAdquirente, NmBandeira)
            ' Only the first row is mapped; when there is no row the method returns Nothing and
            ' does not throw.
            If dtr.Read Then
                Dim ParametroRecebimentoTEFLocal As New ParametroRecebimentoTEFBO(BDados)
                With ParametroRecebimentoTEFLocal
                    'Não alterar a ordem dos tratamentos sem validar compatibilidades !! IcSincronizado vem depois do box CdTipoRecebimento
                    If dtr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtr("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = dtr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
                    If dtr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtr("Nm_Adquirente") IsNot DBNull.Value Then .NmAdquirente = dtr("Nm_Adquirente") Else .NmAdquirente = String.Empty
                    If dtr("Nm_Bandeira") IsNot DBNull.Value Then .NmBandeira = dtr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If dtr("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = dtr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If dtr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtr("No_CheckSum") Else .NoCheckSum = 0
                End With
                objLocal = ParametroRecebimentoTEFLocal
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dtr IsNot Nothing Then
                dtr.Close()
            End If
        End Try
        Return objLocal
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it never opens or closes the connection, so the caller must
    ''' already have BDados open; the Finally block closes only the reader.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,
                              Optional ByVal CdTipoRecebimento As Byte = 0,
                              Optional ByVal NmAdquirente As String = "",
                              Optional ByVal NmBandeira As String = "") As List(Of ParametroRecebimentoTEFBO)
        Dim ParametroRecebimentoTEFDAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim dtr As System.Data.Common.DbDataReader = Nothing
        Dim x As New List(Of ParametroRecebimentoTEFBO)()
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtr = ParametroRecebimentoTEFDAL._consultar(BDados, CdPessoaUsuaria, CdTipoRecebimento, NmAdquirente, NmBandeira)
            While dtr.Read
                Dim ParametroRecebimentoTEFLocal As New ParametroRecebimentoTEFBO(BDados)
                With ParametroRecebimentoTEFLocal
                    'Não alterar a ordem dos tratamentos sem validar compatibilidades !! IcSincronizado vem depois do box CdTipoRecebimento
                    If dtr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtr("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = dtr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
                    If dtr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtr("Nm_Adquirente") IsNot DBNull.Value Then .NmAdquirente = dtr("Nm_Adquirente") Else .NmAdquirente = String.Empty
                    If dtr("Nm_Bandeira") IsNot DBNull.Value Then .NmBandeira = dtr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If dtr("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = dtr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If dtr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtr("No_CheckSum") Else .NoCheckSum = 0
                End With
                x.Add(ParametroRecebimentoTEFLocal)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            If dtr IsNot Nothing Then
                dtr.Close()
            End If
        End Try
        Return x
    End Function

    ''' <summary>
    ''' Stricter than Obter: each of the three keys must be given on its own, so a zero code or
    ''' either empty name throws before any database access.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef NmAdquirente As String,
                           ByRef NmBandeira As String) As ParametroRecebimentoTEFBO
        If CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da ParametroRecebimentoTEF, não foi informado o código CdPessoaUsuaria para pesquisa")
        End If
        If NmAdquirente = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroRecebimentoTEF, não foi informado o código NmAdquirente para pesquisa")
        End If
        If NmBandeira = String.Empty Then
            Throw New Exception("Erro na consulta da ParametroRecebimentoTEF, não foi informado o código NmBandeira para pesquisa")
        End If
        Dim ParametroRecebimentoTEFDAL As IParametroRecebimentoTEFDAL = FabricaDeDados.FabricarParametroRecebimentoTEFDAL
        Dim dtr As System.Data.Common.DbDataReader = Nothing
        Dim objLocal As ParametroRecebimentoTEFBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            dtr = ParametroRecebimentoTEFDAL._obter(BDados, CdPessoaUsuaria, NmAdquirente, NmBandeira)
            If dtr.Read Then
                Dim ParametroRecebimentoTEFLocal As New ParametroRecebimentoTEFBO(BDados)
                With ParametroRecebimentoTEFLocal
                    'Não alterar a ordem dos tratamentos sem validar compatibilidades !! IcSincronizado vem depois do box CdTipoRecebimento
                    If dtr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = dtr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If dtr("Cd_TipoRecebimento") IsNot DBNull.Value Then .CdTipoRecebimento = dtr("Cd_TipoRecebimento") Else .CdTipoRecebimento = 0
                    If dtr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = dtr("Ic_Sincronizado") Else .IcSincronizado = False
                    If dtr("Nm_Adquirente") IsNot DBNull.Value Then .NmAdquirente = dtr("Nm_Adquirente") Else .NmAdquirente = String.Empty
                    If dtr("Nm_Bandeira") IsNot DBNull.Value Then .NmBandeira = dtr("Nm_Bandeira") Else .NmBandeira = String.Empty
                    If dtr("No_BDFezAtualizacao") IsNot DBNull.Value Then .NoBDFezAtualizacao = dtr("No_BDFezAtualizacao") Else .NoBDFezAtualizacao = -1
                    If dtr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = dtr("No_CheckSum") Else .NoCheckSum = 0
                End With
                objLocal = ParametroRecebimentoTEFLocal
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If dtr IsNot Nothing Then
                dtr.Close()
            End If
        End Try
        Return objLocal
    End Function

    ''' <summary>
    ''' Checks the Alterar permission on a short-lived connection, then saves the changed items in
    ''' one new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroRecebimentoTEFBO As List(Of ParametroRecebimentoTEFBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The connection is closed after the check and opened again inside the scope, so the
            ' saves run on a connection opened under the new ambient transaction.
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As ParametroRecebimentoTEFBO In ParametroRecebimentoTEFBO
                    ' Items whose FoiAtualizado is false are skipped and are not bound to BDados;
                    ' an empty list still opens and completes an empty transaction.
                    If obj.FoiAtualizado Then
                        obj.DefinirBDados(BDados)
                        obj._salvar()
                    End If
                Next
                ' Complete must be the last step in the Using block; if any _salvar throws first,
                ' disposing the scope without Complete rolls back every save made in this call.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Same open, check, close and reopen steps as the list version, but the object is saved
    ''' without any FoiAtualizado test.
    ''' </summary>
    Public Sub Salvar(ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroRecebimentoTEFBO.DefinirBDados(BDados)
                ParametroRecebimentoTEFBO._salvar()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' The connection is opened only for the permission check; the returned BO keeps a reference to
    ''' BDados, which is already closed when the method returns.
    ''' </summary>
    Public Function Novo() As ParametroRecebimentoTEFBO
        Dim objNovo As ParametroRecebimentoTEFBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            objNovo = New ParametroRecebimentoTEFBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return objNovo
    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so _incluir works on the plain connection, and its integer
    ''' result is returned to the caller.
    ''' </summary>
    Public Function Incluir(ByRef ParametroRecebimentoTEF As ParametroRecebimentoTEFBO) As Integer
        Dim No As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ParametroRecebimentoTEF.DefinirBDados(BDados)
            No = ParametroRecebimentoTEF._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
        Return No
    End Function

    ''' <summary>
    ''' Like Incluir, no TransactionScope is created; the BO is bound to the open BDados before
    ''' _alterar runs.
    ''' </summary>
    Public Sub Alterar(ByRef ParametroRecebimentoTEF As ParametroRecebimentoTEFBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ParametroRecebimentoTEF.DefinirBDados(BDados)
            ParametroRecebimentoTEF._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list Salvar, every item is deleted with no filter, all within one new
    ''' transaction, so one failed _excluir rolls back every delete in the list.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroRecebimentoTEFBO As List(Of ParametroRecebimentoTEFBO),
                        Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As ParametroRecebimentoTEFBO In ParametroRecebimentoTEFBO
                    obj.DefinirBDados(BDados)
                    obj._excluir()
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
    ''' Single-object delete using the same permission, close and reopen, then transaction steps as
    ''' the list version.
    ''' </summary>
    Public Sub Excluir(ByRef ParametroRecebimentoTEFBO As ParametroRecebimentoTEFBO,
                        Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ParametroRecebimentoTEFBO.DefinirBDados(BDados)
                ParametroRecebimentoTEFBO._excluir()
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for the five names used by this class plus "Imprimir"; any other name throws,
    ''' so a misspelled method name fails loudly and does not deny access quietly.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        'Obtem as permissões deste usuário para este processo
        Dim acessoPermitido As Boolean = False
        ' Needs an open connection, which is why every caller runs this check after AbrirConexao
        ' or on a connection the caller already holds.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoPermitido = True
            Case "Incluir"
                acessoPermitido = True
            Case "Alterar"
                acessoPermitido = True
            Case "Excluir"
                acessoPermitido = True
            Case "Imprimir"
                acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return acessoPermitido
    End Function

#End Region

    ''' <summary>
    ''' Wraps the underscore version with opening and closing the connection and does no permission
    ''' check; the integer result comes straight from the DAL.
    ''' </summary>
    Public Function VerificarSeExistePreAbastecimento(CdPessoaUsuaria As Integer) As Integer
        Try
            BDados.AbrirConexao()
            Return _verificarSeExistePreAbastecimento(CdPessoaUsuaria)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Public, but it does not open the connection, so it suits callers that already hold BDados
    ''' open, for example through the Friend constructor.
    ''' </summary>
    Public Function _verificarSeExistePreAbastecimento(CdPessoaUsuaria As Integer) As Integer
        Return FabricaDeDados.FabricarParametroRecebimentoTEFDAL()._verificarSeExistePreAbastecimento(BDados, CdPessoaUsuaria)
    End Function

End Class
