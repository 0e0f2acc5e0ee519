' Business-layer access to commission grid rows keyed by function, client group, product group and
' user codes. Each operation checks permission through _acessoPermitido, gets a DAL from
' FabricaDeDados, and maps the returned data reader rows into GradeComissaoBO objects bound to
' this instance's BancoDeDados. The public methods open the connection themselves and close it in
' Finally. The Friend _consultar and _obter leave the connection as they find it, so the caller
' must already have opened it. Writes hand the shared BancoDeDados to each BO through
' DefinirBDados and then call the BO's own _salvar, _incluir, _alterar or _excluir. Saves and
' deletes run inside a new TransactionScope.
Imports System.Data.Common
Imports System.Transactions

Public Class GradeComissaoBP

    ''' <summary>
    ''' Connection wrapper shared by every operation of this instance and handed on to every BO this
    ''' class creates or writes.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity passed to Contexto._obterUsuario on each permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public Event AndamentoGradeComissao(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built through an overload that supplies a module
    ''' or a ready BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe GradeComissaoBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Picks the BancoDeDados for the given module value, always with an empty second argument. The
    ''' user is stored for later permission checks.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)

        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.T1
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T1, "")
            Case Comum.Enumerador.ModuloSistema.T2
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T2, "")
            Case Comum.Enumerador.ModuloSistema.T3
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T3, "")
            Case Comum.Enumerador.ModuloSistema.T4
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T4, "")
            Case Comum.Enumerador.ModuloSistema.T5
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T5, "")
            Case Comum.Enumerador.ModuloSistema.T11
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T11, "")
            Case Comum.Enumerador.ModuloSistema.T12
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T12, "")
            Case Comum.Enumerador.ModuloSistema.T16
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T16, "")
            Case Comum.Enumerador.ModuloSistema.T17
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T17, "")
            Case Comum.Enumerador.ModuloSistema.T18
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T18, "")
            Case Comum.Enumerador.ModuloSistema.T19
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.T19, "")
        End Select

        _usuarioVO = UsuarioVO

    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance works on the same connection
    ''' the caller opens and closes.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Zero and empty-string defaults are passed to the DAL unchanged, so how an omitted filter is
    ''' treated depends on IGradeComissaoDAL._consultar. Returns an empty list when the reader has
    ''' no rows.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdFuncao As Integer = 0, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmGrupoCliente As String = "", Optional ByVal NmGrupoProduto As String = "") As List(Of GradeComissaoBO)

        Dim objDAL As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
        Dim dr As DbDataReader = Nothing
        Dim lista As New List(Of GradeComissaoBO)

        Try

            ' Opened before the permission check, because _acessoPermitido looks the user up
            ' through BDados.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._consultar(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria, NmGrupoCliente, NmGrupoProduto)

            ' One BO per row. Each gets the same BDados so it can later save itself on this
            ' connection.
            While dr.Read()
                Dim oj As New GradeComissaoBO(BDados)
                With oj
                    ' Each DBNull column becomes 0, False, 0D or String.Empty. A zero code or
                    ' empty name in a result can therefore mean either a stored zero or a null
                    ' column.
                    If dr("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = CInt(dr("Cd_Funcao")) Else .CdFuncao = 0
                    If dr("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dr("Cd_GrupoCliente")) Else .CdGrupoCliente = 0
                    If dr("Cd_GrupoProduto") IsNot DBNull.Value Then .CdGrupoProduto = CInt(dr("Cd_GrupoProduto")) Else .CdGrupoProduto = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr("Tx_Comissao") IsNot DBNull.Value Then .TxComissao = CDec(dr("Tx_Comissao")) Else .TxComissao = 0D
                    If dr("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dr("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dr("Nm_GrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = CStr(dr("Nm_GrupoProduto")) Else .NmGrupoProduto = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(oj)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection is released even when the
            ' permission check or the read throws.
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Looks up a single row by the four codes. Returns Nothing when the reader yields no row.
    ''' </summary>
    Public Function Obter(ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As GradeComissaoBO

        ' Rejects only the case where all four codes are zero. For example, (0, 0, 5, 0) passes
        ' and reaches the DAL with just the product group set. The check runs before any
        ' connection is opened.
        If CdFuncao = 0 And CdGrupoCliente = 0 And CdGrupoProduto = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da GradeComissao, não foi informado o código para pesquisa")
        End If

        Dim objDAL As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
        Dim dr As DbDataReader = Nothing
        Dim retorno As GradeComissaoBO = Nothing

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._obter(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)

            ' Only the first row is read. Any further rows returned by the DAL are ignored.
            If dr.Read() Then
                Dim oj As New GradeComissaoBO(BDados)
                With oj
                    If dr("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = CInt(dr("Cd_Funcao")) Else .CdFuncao = 0
                    If dr("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dr("Cd_GrupoCliente")) Else .CdGrupoCliente = 0
                    If dr("Cd_GrupoProduto") IsNot DBNull.Value Then .CdGrupoProduto = CInt(dr("Cd_GrupoProduto")) Else .CdGrupoProduto = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr("Tx_Comissao") IsNot DBNull.Value Then .TxComissao = CDec(dr("Tx_Comissao")) Else .TxComissao = 0D
                    If dr("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dr("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dr("Nm_GrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = CStr(dr("Nm_GrupoProduto")) Else .NmGrupoProduto = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                retorno = oj
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return retorno

    End Function

    ''' <summary>
    ''' Same mapping as Consultar but without opening or closing BDados. It is meant for callers
    ''' that already hold the connection open, for example inside their own transaction. Only the
    ''' reader is closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdFuncao As Integer = 0, Optional ByVal CdGrupoCliente As Integer = 0, Optional ByVal CdGrupoProduto As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal NmGrupoCliente As String = "", Optional ByVal NmGrupoProduto As String = "") As List(Of GradeComissaoBO)

        Dim objDAL As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
        Dim dr As DbDataReader = Nothing
        Dim lista As New List(Of GradeComissaoBO)

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._consultar(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria, NmGrupoCliente, NmGrupoProduto)

            While dr.Read()
                Dim oj As New GradeComissaoBO(BDados)
                With oj
                    If dr("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = CInt(dr("Cd_Funcao")) Else .CdFuncao = 0
                    If dr("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dr("Cd_GrupoCliente")) Else .CdGrupoCliente = 0
                    If dr("Cd_GrupoProduto") IsNot DBNull.Value Then .CdGrupoProduto = CInt(dr("Cd_GrupoProduto")) Else .CdGrupoProduto = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr("Tx_Comissao") IsNot DBNull.Value Then .TxComissao = CDec(dr("Tx_Comissao")) Else .TxComissao = 0D
                    If dr("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dr("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dr("Nm_GrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = CStr(dr("Nm_GrupoProduto")) Else .NmGrupoProduto = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                lista.Add(oj)
            End While

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return lista

    End Function

    ''' <summary>
    ''' Connection-neutral counterpart of Obter, with the same all-zero guard. The caller must have
    ''' BDados open before calling.
    ''' </summary>
    Friend Function _obter(ByRef CdFuncao As Integer, ByRef CdGrupoCliente As Integer, ByRef CdGrupoProduto As Integer, ByRef CdPessoaUsuaria As Integer) As GradeComissaoBO

        If CdFuncao = 0 And CdGrupoCliente = 0 And CdGrupoProduto = 0 And CdPessoaUsuaria = 0 Then
            Throw New Exception("Erro na consulta da GradeComissao, não foi informado o código para pesquisa")
        End If

        Dim objDAL As IGradeComissaoDAL = FabricaDeDados.FabricarGradeComissaoDAL()
        Dim dr As DbDataReader = Nothing
        Dim retorno As GradeComissaoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            dr = objDAL._obter(BDados, CdFuncao, CdGrupoCliente, CdGrupoProduto, CdPessoaUsuaria)

            If dr.Read() Then
                Dim oj As New GradeComissaoBO(BDados)
                With oj
                    If dr("Cd_Funcao") IsNot DBNull.Value Then .CdFuncao = CInt(dr("Cd_Funcao")) Else .CdFuncao = 0
                    If dr("Cd_GrupoCliente") IsNot DBNull.Value Then .CdGrupoCliente = CInt(dr("Cd_GrupoCliente")) Else .CdGrupoCliente = 0
                    If dr("Cd_GrupoProduto") IsNot DBNull.Value Then .CdGrupoProduto = CInt(dr("Cd_GrupoProduto")) Else .CdGrupoProduto = 0
                    If dr("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CInt(dr("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = 0
                    If dr("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CBool(dr("Ic_Sincronizado")) Else .IcSincronizado = False
                    If dr("Tx_Comissao") IsNot DBNull.Value Then .TxComissao = CDec(dr("Tx_Comissao")) Else .TxComissao = 0D
                    If dr("Nm_GrupoCliente") IsNot DBNull.Value Then .NmGrupoCliente = CStr(dr("Nm_GrupoCliente")) Else .NmGrupoCliente = String.Empty
                    If dr("Nm_GrupoProduto") IsNot DBNull.Value Then .NmGrupoProduto = CStr(dr("Nm_GrupoProduto")) Else .NmGrupoProduto = String.Empty
                    If dr("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CInt(dr("No_CheckSum")) Else .NoCheckSum = 0
                End With
                retorno = oj
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If dr IsNot Nothing Then dr.Close()
        End Try

        Return retorno

    End Function

    ''' <summary>
    ''' Saves a batch in one new transaction. Only items whose FoiAtualizado is True are written. An
    ''' empty list, or one with no updated items, completes the transaction with no work.
    ''' </summary>
    Public Sub Salvar(ByRef GradeComissaoBO As List(Of GradeComissaoBO))

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' The permission check runs on a connection opened outside the transaction. Closing it
            ' here and reopening it inside the scope lets a provider that supports ambient
            ' transactions enlist the new connection.
            BDados.FecharConexao()

            ' RequiresNew starts an independent transaction even if the caller already has an
            ' ambient one, so this batch commits or rolls back on its own.
            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each oj In GradeComissaoBO
                    If oj.FoiAtualizado Then
                        ' Rebinding each item to this instance's BDados makes every _salvar call
                        ' run on the connection opened inside the scope.
                        oj.DefinirBDados(BDados)
                        oj._salvar()
                    End If
                Next

                ' If any _salvar throws, this line is skipped and disposing the scope rolls the
                ' transaction back.
                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item save with the same close, open-in-scope, then Complete sequence as the batch
    ''' overload. Unlike the batch overload, it does not check FoiAtualizado before saving.
    ''' </summary>
    Public Sub Salvar(ByRef GradeComissaoBO As GradeComissaoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                GradeComissaoBO.DefinirBDados(BDados)

                GradeComissaoBO._salvar()

                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the Alterar permission and returns an empty BO bound to BDados. The Finally closes
    ''' the connection after the return value is built, so the BO holds a closed BancoDeDados until
    ''' a later call reopens it.
    ''' </summary>
    Public Function Novo() As GradeComissaoBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New GradeComissaoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one BO and returns the Integer its _incluir produces. There is no TransactionScope
    ''' here, so the insert runs on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef GradeComissao As GradeComissaoBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            GradeComissao.DefinirBDados(BDados)
            Return GradeComissao._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one BO directly on the open connection, without a transaction scope, after the
    ''' Alterar permission check.
    ''' </summary>
    Public Sub Alterar(ByRef GradeComissao As GradeComissaoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            GradeComissao.DefinirBDados(BDados)
            GradeComissao._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item in the list in one new transaction, whether or not it was updated. A
    ''' failure on any item leaves Complete unreached, so the scope rolls back the whole batch.
    ''' IcSincronizando is not read in this method.
    ''' </summary>
    Public Sub Excluir(ByRef GradeComissaoBO As List(Of GradeComissaoBO), Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Reopened inside the scope for the same reason as in Salvar.
                BDados.AbrirConexao()

                For Each oj In GradeComissaoBO
                    oj.DefinirBDados(BDados)
                    oj._excluir()
                Next

                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-item delete using the same permission check, then close, then reopen inside a
    ''' RequiresNew scope.
    ''' </summary>
    Public Sub Excluir(ByRef GradeComissaoBO As GradeComissaoBO, Optional ByVal IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            Using transacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                GradeComissaoBO.DefinirBDados(BDados)
                GradeComissaoBO._excluir()

                transacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Maps the operation name to a permission flag. Each of the five listed names returns True.
    ''' Any other string, including a different spelling, throws ErroGenericoException instead of
    ''' returning False, so callers must pass these exact literals.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim UsuarioBO As UsuarioBO
        Dim lgRetorno As Boolean = False

        ' The user lookup goes through BDados. In the public methods this is why the connection is
        ' opened before the check.
        UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo

            Case "Consultar"
                lgRetorno = True

            Case "Incluir"
                lgRetorno = True

            Case "Alterar"
                lgRetorno = True

            Case "Excluir"
                lgRetorno = True

            ' The literal is spelled "Impremir", and a caller must use that exact spelling to
            ' match this case.
            Case "Impremir"
                lgRetorno = True

            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))

        End Select

        Return lgRetorno

    End Function

End Class
