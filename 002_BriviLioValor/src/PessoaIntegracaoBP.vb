''' <summary>
''' Business layer for PessoaIntegracao records, each carrying operator, person and integration
''' codes, a synchronized flag and a checksum. Reads go through a DAL from FabricaDeDados that
''' returns a DbDataReader over the shared BancoDeDados, and each row becomes a PessoaIntegracaoBO.
''' Writes are delegated to the BOs themselves after they are bound to that same BancoDeDados.
''' Public methods open the connection, check permission by operation name, do their work and close
''' the connection in Finally. The Friend _consultar and _obter leave connection handling to their
''' caller, and the list and single-object Salvar and Excluir wrap their work in a new
''' TransactionScope.
''' </summary>
Public Class PessoaIntegracaoBP
     
    ''' <summary>
    ''' Database object shared with every PessoaIntegracaoBO built or saved here, handed over
    ''' through the BO constructor or DefinirBDados, so the BOs work on the same object this class
    ''' opens and closes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Sub New()

        ' Throws unconditionally, so no instance can be created without a module; one of the other
        ' constructors must be used.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe PessoaIntegracaoBP sem informar o módulo do Sistema")

    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        ' Each listed module gets its own BancoDeDados built with that same module value and an
        ' empty string; a module value not listed here matches no Case and leaves _BDados at
        ' Nothing.
        Select Case NoModuloSistema

            Case Comum.Enumerador.ModuloSistema.Admin
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Admin, "")
            Case Comum.Enumerador.ModuloSistema.Balcao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Balcao, "")
            Case Comum.Enumerador.ModuloSistema.Callcenter
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Callcenter, "")
            Case Comum.Enumerador.ModuloSistema.Enterprise
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Enterprise, "")
            Case Comum.Enumerador.ModuloSistema.Restaurante
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Restaurante, "")
            Case Comum.Enumerador.ModuloSistema.Servidor_Consulta_Credito
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor_Consulta_Credito, "")
            Case Comum.Enumerador.ModuloSistema.Servidor_Admin_Vale
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor_Admin_Vale, "")
            Case Comum.Enumerador.ModuloSistema.Servidor_Callcenter_Vale
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor_Callcenter_Vale, "")
            Case Comum.Enumerador.ModuloSistema.Servidor_Balcao_Vale
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor_Balcao_Vale, "")
            Case Comum.Enumerador.ModuloSistema.Servidor_Restaurante_Vale
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Servidor_Restaurante_Vale, "")
        End Select

        Me._usuarioVO = UsuarioVO

    End Sub


    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of building one, so this instance and the caller
    ''' share the same connection state; being Friend, it is reachable only from the same assembly.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)

        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO

    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return Me._BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoPessoaIntegracao(ByVal DsAndamento As String)


#Region "Consultar"

    ''' <summary>
    ''' Builds one BO per row the DAL reader yields for CdPessoa, so a query with no rows returns an
    ''' empty list rather than Nothing. The default 0 is passed to the DAL unchanged; this method
    ''' gives it no meaning of its own.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoa As Integer = 0) As List(Of PessoaIntegracaoBO)

        Dim PessoaIntegracaoDAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaPessoaIntegracaoBO As New List(Of PessoaIntegracaoBO)

        Try


            ' Opened before the permission check because _acessoPermitido loads the user through
            ' BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If
            ' The reader stays open while rows are mapped and is closed only in Finally, after the
            ' connection.
            Reader = PessoaIntegracaoDAL._consultar(Me.BDados, CdPessoa)

            While Reader.Read

                ' Every BO receives this class's BDados, so a later save through it uses the same
                ' database object.
                Dim PessoaIntegracaoBOTmp As New PessoaIntegracaoBO(Me.BDados)

                ' Each column is tested against DBNull first because CInt or CBool on DBNull would
                ' throw; a NULL column assigns Nothing, which gives the property its type's
                ' default value. Example: a row with Cd_Pessoa 12 and Ic_Sincronizado NULL yields
                ' CdPessoa 12 and IcSincronizado at its default.
                With PessoaIntegracaoBOTmp

                    'PK
                    If Reader.Item("Cd_Operador") IsNot DBNull.Value Then
                        .CdOperador = CInt(Reader.Item("Cd_Operador"))
                    Else
                        .CdOperador = Nothing
                    End If


                    If Reader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(Reader.Item("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If

                    If Reader.Item("Cd_PessoaIntegracao") IsNot DBNull.Value Then
                        .CdPessoaIntegracao = CInt(Reader.Item("Cd_PessoaIntegracao"))
                    Else
                        .CdPessoaIntegracao = Nothing
                    End If

                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ListaPessoaIntegracaoBO.Add(PessoaIntegracaoBOTmp)

            End While

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs on success and on error alike, so the connection and the reader are released
            ' even when a row fails to convert.
            Me.BDados.FecharConexao()

            If Reader IsNot Nothing Then Reader.Close()

        End Try

        Return ListaPessoaIntegracaoBO

    End Function

    ''' <summary>
    ''' Maps at most one row: only the first row the DAL returns is read, and with no row the result
    ''' is Nothing. A CdPessoa of 0 is rejected before any connection is opened.
    ''' </summary>
    Public Function Obter(ByRef CdPessoa As Integer) As PessoaIntegracaoBO

        If CdPessoa = 0 Then
            Throw New Exception("Erro na consulta da PessoaIntegracao, não foi informado o código para pesquisa")
        End If

        Dim PessoaIntegracaoDAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
        Dim Reader As Common.DbDataReader
        Dim PessoaIntegracaoBOTmp As PessoaIntegracaoBO = Nothing

        Try


            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If
            Reader = PessoaIntegracaoDAL._obter(Me.BDados, CdPessoa)

            If Reader.Read Then

                PessoaIntegracaoBOTmp = New PessoaIntegracaoBO(Me.BDados)

                With PessoaIntegracaoBOTmp
                    'PK
                    If Reader.Item("Cd_Operador") IsNot DBNull.Value Then
                        .CdOperador = CInt(Reader.Item("Cd_Operador"))
                    Else
                        .CdOperador = Nothing
                    End If


                    If Reader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(Reader.Item("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If

                    If Reader.Item("Cd_PessoaIntegracao") IsNot DBNull.Value Then
                        .CdPessoaIntegracao = CInt(Reader.Item("Cd_PessoaIntegracao"))
                    Else
                        .CdPessoaIntegracao = Nothing
                    End If

                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

            If Reader IsNot Nothing Then Reader.Close()

        End Try
        Return PessoaIntegracaoBOTmp

    End Function

#End Region

#Region "Consultas Internas"

    ''' <summary>
    ''' Same row mapping as Consultar, but it neither opens nor closes the connection, so it runs on
    ''' whatever connection state the caller has already set up on BDados.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoa As Integer = 0) As List(Of PessoaIntegracaoBO)

        Dim PessoaIntegracaoDAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaPessoaIntegracaoBO As New List(Of PessoaIntegracaoBO)

        Try

            ' The permission check still goes through BDados here, so it relies on the caller's
            ' connection as well.
            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            End If

            Reader = PessoaIntegracaoDAL._consultar(Me.BDados, CdPessoa)

            While Reader.Read

                Dim PessoaIntegracaoBOTmp As New PessoaIntegracaoBO(Me.BDados)

                With PessoaIntegracaoBOTmp
                    'PK
                    If Reader.Item("Cd_Operador") IsNot DBNull.Value Then
                        .CdOperador = CInt(Reader.Item("Cd_Operador"))
                    Else
                        .CdOperador = Nothing
                    End If


                    If Reader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(Reader.Item("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If

                    If Reader.Item("Cd_PessoaIntegracao") IsNot DBNull.Value Then
                        .CdPessoaIntegracao = CInt(Reader.Item("Cd_PessoaIntegracao"))
                    Else
                        .CdPessoaIntegracao = Nothing
                    End If

                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

                ListaPessoaIntegracaoBO.Add(PessoaIntegracaoBOTmp)

            End While

        Catch ex As Exception

            Throw ex

        Finally


            ' Only the reader is closed; the connection is left as the caller had it.
            If Reader IsNot Nothing Then Reader.Close()

        End Try

        Return ListaPessoaIntegracaoBO

    End Function

    ''' <summary>
    ''' Friend counterpart of Obter with the same CdPessoa 0 rule and single-row mapping, without
    ''' opening or closing the connection.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoa As Integer) As PessoaIntegracaoBO

        If CdPessoa = 0 Then
            Throw New Exception("Erro na consulta da PessoaIntegracao, não foi informado o código para pesquisa")
        End If

        Dim PessoaIntegracaoDAL As IPessoaIntegracaoDAL = FabricaDeDados.FabricarPessoaIntegracaoDAL
        Dim Reader As Common.DbDataReader
        Dim PessoaIntegracaoBOTmp As PessoaIntegracaoBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            Reader = PessoaIntegracaoDAL._obter(Me.BDados, CdPessoa)

            If Reader.Read Then

                PessoaIntegracaoBOTmp = New PessoaIntegracaoBO(Me.BDados)

                With PessoaIntegracaoBOTmp
                    'PK
                    If Reader.Item("Cd_Operador") IsNot DBNull.Value Then
                        .CdOperador = CInt(Reader.Item("Cd_Operador"))
                    Else
                        .CdOperador = Nothing
                    End If


                    If Reader.Item("Cd_Pessoa") IsNot DBNull.Value Then
                        .CdPessoa = CInt(Reader.Item("Cd_Pessoa"))
                    Else
                        .CdPessoa = Nothing
                    End If

                    If Reader.Item("Cd_PessoaIntegracao") IsNot DBNull.Value Then
                        .CdPessoaIntegracao = CInt(Reader.Item("Cd_PessoaIntegracao"))
                    Else
                        .CdPessoaIntegracao = Nothing
                    End If

                    If Reader.Item("Ic_Sincronizado") IsNot DBNull.Value Then
                        .IcSincronizado = CBool(Reader.Item("Ic_Sincronizado"))
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Reader.Item("No_CheckSum") IsNot DBNull.Value Then
                        .NoCheckSum = CInt(Reader.Item("No_CheckSum"))
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If

        Catch ex As Exception

            Throw ex

        Finally


            If Reader IsNot Nothing Then Reader.Close()

        End Try
        Return PessoaIntegracaoBOTmp

    End Function

#End Region

#Region "Salvar"

    ''' <summary>
    ''' Saves only the BOs whose FoiAtualizado is True, all in one new transaction. Example: a list
    ''' of three flagged True, False, True makes two _salvar calls; if the second call throws,
    ''' Scope.Complete is skipped and disposing the scope rolls back the first. An empty list
    ''' completes the scope with no work.
    ''' </summary>
    Public Sub Salvar(ByRef PessoaIntegracaoBO As List(Of PessoaIntegracaoBO))

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If

            ' The connection opened for the permission check is closed before the scope exists and
            ' reopened inside it, so it is opened while the new scope is the ambient transaction.
            Me.BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller is already inside
            ' one, so this commit or rollback is independent of the caller's.
            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ObjPessoaIntegracaoBO As PessoaIntegracaoBO In PessoaIntegracaoBO

                    If ObjPessoaIntegracaoBO.FoiAtualizado Then

                        ' Binds each BO to this class's BDados so it writes over the connection
                        ' opened inside the scope.
                        ObjPessoaIntegracaoBO.DefinirBDados(Me.BDados)
                        ObjPessoaIntegracaoBO._salvar()

                    End If

                Next

                ' Reached only when every save in the loop returned without throwing.
                Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            ' Runs after the Using block has disposed the scope, and also after any failure,
            ' including a failed permission check.
            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object version: the BO is saved whether or not FoiAtualizado is set, inside its own
    ''' new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef PessoaIntegracaoBO As PessoaIntegracaoBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            End If

            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                ' The BO must be bound to BDados before _salvar, because the save runs through the
                ' connection reopened inside the scope.
                PessoaIntegracaoBO.DefinirBDados(Me.BDados)

                PessoaIntegracaoBO._salvar()

                Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Novo"

    ''' <summary>
    ''' Returns a new BO bound to BDados after an Alterar permission check. The connection is used
    ''' only for that check and is closed by Finally once the return value has been built.
    ''' </summary>
    Public Function Novo() As PessoaIntegracaoBO

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            End If

            Return New PessoaIntegracaoBO(Me.BDados)

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

#End Region

#Region "Incluir"

    ''' <summary>
    ''' Returns the integer produced by the BO's _incluir. Unlike Salvar, it runs without a
    ''' TransactionScope, on the connection opened here.
    ''' </summary>
    Public Function Incluir(ByRef PessoaIntegracao As PessoaIntegracaoBO) As Integer

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            End If

            PessoaIntegracao.DefinirBDados(Me.BDados)

            Return PessoaIntegracao._incluir()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Function

#End Region

#Region "Alterar"

    ''' <summary>
    ''' Runs _alterar directly on the connection opened here, with no TransactionScope, so any
    ''' rollback is up to the BO's own code.
    ''' </summary>
    Public Sub Alterar(ByRef PessoaIntegracao As PessoaIntegracaoBO)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then

                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            End If

            PessoaIntegracao.DefinirBDados(Me.BDados)

            PessoaIntegracao._alterar()

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Excluir"

    ''' <summary>
    ''' Deletes every BO in the list, with no FoiAtualizado filter, inside one new transaction. A
    ''' failure on any item skips Scope.Complete, so none of the deletions are committed.
    ''' </summary>
    Public Sub Excluir(ByRef PessoaIntegracaoBO As List(Of PessoaIntegracaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If

            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                For Each ObjPessoaIntegracaoBO As PessoaIntegracaoBO In PessoaIntegracaoBO

                    ObjPessoaIntegracaoBO.DefinirBDados(Me.BDados)
                    ObjPessoaIntegracaoBO._excluir()

                Next

                Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Single-object delete in its own new transaction, with the same open, close and reopen order
    ''' as the list version.
    ''' </summary>
    Public Sub Excluir(ByRef PessoaIntegracaoBO As PessoaIntegracaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then

                Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            End If

            Me.BDados.FecharConexao()

            Using Scope As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                Me.BDados.AbrirConexao()

                PessoaIntegracaoBO.DefinirBDados(Me.BDados)
                PessoaIntegracaoBO._excluir()

                Scope.Complete()

            End Using

        Catch ex As Exception

            Throw ex

        Finally

            Me.BDados.FecharConexao()

        End Try

    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads the user through Contexto._obterUsuario before checking dsMetodo, so every call uses
    ''' BDados. Each of the five names Consultar, Incluir, Alterar, Excluir and Imprimir returns
    ''' True. Callers must pass those exact literals, because any other string, a misspelling
    ''' included, throws instead of returning False.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim blRetorno As Boolean = False
        Dim objUsuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo

            Case "Consultar"

                blRetorno = True

            Case "Incluir"

                blRetorno = True

            Case "Alterar"

                blRetorno = True

            Case "Excluir"

                blRetorno = True

            Case "Imprimir"

                blRetorno = True

            Case Else
                ' The message joins dsMetodo with the support text inside the {0} placeholder, so
                ' the rejected operation name appears in what the caller sees.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return blRetorno

    End Function

#End Region

End Class
