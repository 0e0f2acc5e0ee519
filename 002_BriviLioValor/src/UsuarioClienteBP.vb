' Coordinates the business rules for user-client records. A constructor first picks a BancoDeDados
' for a system module and a user; later calls use that object. Each public method opens the
' connection, checks permission through _acessoPermitido, and then does one of two things. Reads
' go to the data-access object built by FabricaDeDados and are mapped into UsuarioClienteBO
' objects. Writes go to each BO's own _salvar, _incluir, _alterar or _excluir, after the shared
' BDados is handed to it. The Friend _consultar and _obter do the same reads but never open or
' close the connection, so the caller must already hold it open.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class UsuarioClienteBP

    ''' <summary>
    ''' Database access object shared by this coordinator and by every UsuarioClienteBO it creates,
    ''' reads or saves. It is set only by a constructor.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Acting user, passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return Me._usuarioVO
        End Get
    End Property

    Public Event AndamentoUsuarioCliente(ByVal DsAndamento As String)

    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe UsuarioClienteBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module maps to a BancoDeDados for that same module, with an empty second
        ' argument. A module value not listed here leaves _BDados as Nothing, and any later method
        ' that calls BDados.AbrirConexao then throws a NullReferenceException.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Brivilio
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Brivilio, "")
            Case Comum.Enumerador.ModuloSistema.Valor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor, "")
            Case Comum.Enumerador.ModuloSistema.Formulario
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Formulario, "")
            Case Comum.Enumerador.ModuloSistema.Atualizacao
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Atualizacao, "")
            Case Comum.Enumerador.ModuloSistema.Auditoria
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Auditoria, "")
            Case Comum.Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Boleto, "")
            Case Comum.Enumerador.ModuloSistema.UtilitarioPDV
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.UtilitarioPDV, "")
            Case Comum.Enumerador.ModuloSistema.PontoDeVenda
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.PontoDeVenda, "")
            Case Comum.Enumerador.ModuloSistema.Gerencial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerencial, "")
            Case Comum.Enumerador.ModuloSistema.OFX
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.OFX, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados, so this coordinator works on the caller's connection and
    ''' any transaction it is in, instead of creating its own.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Zero or empty arguments are passed unchanged to the data-access _consultar, which decides
    ''' how they filter. When no row matches, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Int32 = 0, _
                              Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                              Optional ByVal DsEmail As String = "") As List(Of UsuarioClienteBO)

        Dim usuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim listaUsuarioClienteBO As List(Of UsuarioClienteBO) = New List(Of UsuarioClienteBO)()
        Dim usuarioClienteBO As UsuarioClienteBO
        Try

            ' The connection is opened before the permission check because _acessoPermitido reads
            ' the user through Contexto with this same BDados.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Obtém os campos da tabela UsuarioCliente.
            dr = usuarioClienteDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, DsEmail)

            ' Each row becomes a new BO bound to BDados. A NULL column becomes Nothing, the
            ' default of the property's type, for the code, flag and number fields, and
            ' String.Empty for the text fields. So a NULL Ds_Email and an empty Ds_Email give the
            ' same DsEmail.
            While dr.Read()

                usuarioClienteBO = New UsuarioClienteBO(BDados)

                With usuarioClienteBO

                    If Not dr("Cd_Cliente") Is System.DBNull.Value Then .CdCliente = CType(dr("Cd_Cliente"), Int32) Else .CdCliente = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Ds_CriptoSenha") Is System.DBNull.Value Then .DsCriptoSenha = CType(dr("Ds_CriptoSenha"), String) Else .DsCriptoSenha = String.Empty
                    If Not dr("Ds_Email") Is System.DBNull.Value Then .DsEmail = CType(dr("Ds_Email"), String) Else .DsEmail = String.Empty
                    If Not dr("Ic_AlterarSenhaProximoAcesso") Is System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CType(dr("Ic_AlterarSenhaProximoAcesso"), Boolean) Else .IcAlterarSenhaProximoAcesso = Nothing
                    If Not dr("No_NivelAcesso") Is System.DBNull.Value Then .NoNivelAcesso = CType(dr("No_NivelAcesso"), Int32) Else .NoNivelAcesso = Nothing
                    If Not dr("Ds_NivelAcesso") Is System.DBNull.Value Then .DsNivelAcesso = CType(dr("Ds_NivelAcesso"), String) Else .DsNivelAcesso = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Int32) Else .NoCheckSum = Nothing

                End With
                listaUsuarioClienteBO.Add(usuarioClienteBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure. dr is still Nothing when the failure came before the
            ' data-access call, such as a refused permission, so the reader is closed only when
            ' one was returned.
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return listaUsuarioClienteBO
    End Function

    ''' <summary>
    ''' Rejects the call only when all three keys are unset. For example, (0, 0, "") throws, while
    ''' (5, 0, "") passes. VB's non-short-circuit And evaluates every comparison. The ByRef keys are
    ''' passed on to the data-access _obter unchanged.
    ''' </summary>
    Public Function Obter(ByRef CdCliente As Int32, ByRef CdPessoaUsuaria As Int32, ByRef DsEmail As String) As UsuarioClienteBO
        If CdCliente = Nothing And CdPessoaUsuaria = Nothing And DsEmail = String.Empty Then
            Throw New System.Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
        End If
        Dim usuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        ' Left uninitialized, but VB locals start as Nothing, so the Finally check still works
        ' when the method fails before the reader is assigned.
        Dim dr As System.Data.Common.DbDataReader
        Dim usuarioClienteBO As UsuarioClienteBO = Nothing
        Dim usuarioClienteBOAux As UsuarioClienteBO
        Try

            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Obtém os campos da tabela UsuarioCliente.
            dr = usuarioClienteDAL._obter(BDados, CdCliente, CdPessoaUsuaria, DsEmail)

            ' Only the first row is mapped; any further rows are ignored. When there are no rows,
            ' the method returns Nothing.
            If dr.Read Then

                usuarioClienteBOAux = New UsuarioClienteBO(BDados)

                With usuarioClienteBOAux

                    If Not dr("Cd_Cliente") Is System.DBNull.Value Then .CdCliente = CType(dr("Cd_Cliente"), Int32) Else .CdCliente = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Ds_CriptoSenha") Is System.DBNull.Value Then .DsCriptoSenha = CType(dr("Ds_CriptoSenha"), String) Else .DsCriptoSenha = String.Empty
                    If Not dr("Ds_Email") Is System.DBNull.Value Then .DsEmail = CType(dr("Ds_Email"), String) Else .DsEmail = String.Empty
                    If Not dr("Ic_AlterarSenhaProximoAcesso") Is System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CType(dr("Ic_AlterarSenhaProximoAcesso"), Boolean) Else .IcAlterarSenhaProximoAcesso = Nothing
                    If Not dr("No_NivelAcesso") Is System.DBNull.Value Then .NoNivelAcesso = CType(dr("No_NivelAcesso"), Int32) Else .NoNivelAcesso = Nothing
                    If Not dr("Ds_NivelAcesso") Is System.DBNull.Value Then .DsNivelAcesso = CType(dr("Ds_NivelAcesso"), String) Else .DsNivelAcesso = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Int32) Else .NoCheckSum = Nothing

                End With
                ' The result is assigned only after every field is filled, so the method returns
                ' either a complete BO or Nothing.
                usuarioClienteBO = usuarioClienteBOAux
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return usuarioClienteBO
    End Function

    ' Consulta básica
    Friend Function _consultar(Optional ByVal CdCliente As Int32 = 0, _
                               Optional ByVal CdPessoaUsuaria As Int32 = 0, _
                               Optional ByVal DsEmail As String = "") As List(Of UsuarioClienteBO)

        ' Same query and mapping as Consultar, but for callers that already hold BDados open, such
        ' as a transaction run by another coordinator through the Friend constructor. The
        ' permission check inside also needs that open connection.
        Dim usuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL()
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim listaUsuarioClienteBO As List(Of UsuarioClienteBO) = New List(Of UsuarioClienteBO)()
        Dim usuarioClienteBO As UsuarioClienteBO
        Try

            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Obtém os campos da tabela UsuarioCliente.
            dr = usuarioClienteDAL._consultar(BDados, CdCliente, CdPessoaUsuaria, DsEmail)

            While dr.Read()

                usuarioClienteBO = New UsuarioClienteBO(BDados)

                With usuarioClienteBO

                    If Not dr("Cd_Cliente") Is System.DBNull.Value Then .CdCliente = CType(dr("Cd_Cliente"), Int32) Else .CdCliente = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Ds_CriptoSenha") Is System.DBNull.Value Then .DsCriptoSenha = CType(dr("Ds_CriptoSenha"), String) Else .DsCriptoSenha = String.Empty
                    If Not dr("Ds_Email") Is System.DBNull.Value Then .DsEmail = CType(dr("Ds_Email"), String) Else .DsEmail = String.Empty
                    If Not dr("Ic_AlterarSenhaProximoAcesso") Is System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CType(dr("Ic_AlterarSenhaProximoAcesso"), Boolean) Else .IcAlterarSenhaProximoAcesso = Nothing
                    If Not dr("No_NivelAcesso") Is System.DBNull.Value Then .NoNivelAcesso = CType(dr("No_NivelAcesso"), Int32) Else .NoNivelAcesso = Nothing
                    If Not dr("Ds_NivelAcesso") Is System.DBNull.Value Then .DsNivelAcesso = CType(dr("Ds_NivelAcesso"), String) Else .DsNivelAcesso = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Int32) Else .NoCheckSum = Nothing

                End With
                listaUsuarioClienteBO.Add(usuarioClienteBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed; the connection stays open for the caller.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return listaUsuarioClienteBO
    End Function

    ' Retorna um objeto da business.
    Friend Function _obter(ByRef CdCliente As Int32, _
                          ByRef CdPessoaUsuaria As Int32, _
                          ByRef DsEmail As String) As UsuarioClienteBO
        ' Same guard as Obter: at least one of the three keys must be set, or the method throws.
        If CdCliente = Nothing And CdPessoaUsuaria = Nothing And DsEmail = String.Empty Then
            Throw New System.Exception("Erro na consulta da UsuarioCliente, não foi informado o código para pesquisa")
        End If
        Dim usuarioClienteDAL As IUsuarioClienteDAL = FabricaDeDados.FabricarUsuarioClienteDAL
        Dim dr As System.Data.Common.DbDataReader
        Dim usuarioClienteBO As UsuarioClienteBO = Nothing
        Dim usuarioClienteBOAux As UsuarioClienteBO
        Try

            ' No AbrirConexao here, so the caller must already have the connection open.
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' Obtém os campos da tabela UsuarioCliente.
            dr = usuarioClienteDAL._obter(BDados, CdCliente, CdPessoaUsuaria, DsEmail)

            If dr.Read Then

                usuarioClienteBOAux = New UsuarioClienteBO(BDados)

                With usuarioClienteBOAux

                    If Not dr("Cd_Cliente") Is System.DBNull.Value Then .CdCliente = CType(dr("Cd_Cliente"), Int32) Else .CdCliente = Nothing
                    If Not dr("Cd_PessoaUsuaria") Is System.DBNull.Value Then .CdPessoaUsuaria = CType(dr("Cd_PessoaUsuaria"), Int32) Else .CdPessoaUsuaria = Nothing
                    If Not dr("Ds_CriptoSenha") Is System.DBNull.Value Then .DsCriptoSenha = CType(dr("Ds_CriptoSenha"), String) Else .DsCriptoSenha = String.Empty
                    If Not dr("Ds_Email") Is System.DBNull.Value Then .DsEmail = CType(dr("Ds_Email"), String) Else .DsEmail = String.Empty
                    If Not dr("Ic_AlterarSenhaProximoAcesso") Is System.DBNull.Value Then .IcAlterarSenhaProximoAcesso = CType(dr("Ic_AlterarSenhaProximoAcesso"), Boolean) Else .IcAlterarSenhaProximoAcesso = Nothing
                    If Not dr("No_NivelAcesso") Is System.DBNull.Value Then .NoNivelAcesso = CType(dr("No_NivelAcesso"), Int32) Else .NoNivelAcesso = Nothing
                    If Not dr("Ds_NivelAcesso") Is System.DBNull.Value Then .DsNivelAcesso = CType(dr("Ds_NivelAcesso"), String) Else .DsNivelAcesso = String.Empty
                    If Not dr("No_CheckSum") Is System.DBNull.Value Then .NoCheckSum = CType(dr("No_CheckSum"), Int32) Else .NoCheckSum = Nothing

                End With
                usuarioClienteBO = usuarioClienteBOAux
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes only the reader and leaves the caller's connection open.
            If Not dr Is Nothing Then dr.Close()
        End Try
        Return usuarioClienteBO
    End Function

    ''' <summary>
    ''' Saves every changed item in the list inside one new transaction. Either all the changed
    ''' items commit or, if any _salvar throws, Complete is skipped and disposing the scope rolls
    ''' everything back. An empty list, or one with no changed item, completes an empty transaction.
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioClienteBO As List(Of UsuarioClienteBO))

        Try
            Me.BDados.AbrirConexao()


            ' The connection was opened only for this check. It is closed next so that it can be
            ' opened again inside the scope and join the ambient transaction.
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Garante que a conexão está fechada antes de iniciar a transação.
            Me.BDados.FecharConexao()

            ' Inicia transação.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão.
                Me.BDados.AbrirConexao()

                ' Items whose FoiAtualizado is False are skipped. Whether _salvar inserts or
                ' updates is decided by the BO.
                For Each usuarioCliente As UsuarioClienteBO In UsuarioClienteBO

                    ' Verifica se o registro foi atualizado.
                    If usuarioCliente.FoiAtualizado Then
                        ' Chama o método para incluir ou alterar.
                        usuarioCliente.DefinirBDados(Me.BDados)
                        ' Each BO was rebound to this coordinator's BDados on the line above, so
                        ' its write uses the connection opened inside the scope.
                        usuarioCliente._salvar()
                    End If
                Next
                ' Must stay the last step in the scope. An exception in the loop prevents it, and
                ' the transaction then rolls back.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Also closes the connection when the permission check failed before the transaction
            ' began.
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the item without looking at FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef UsuarioClienteBO As UsuarioClienteBO)
        Try
            Me.BDados.AbrirConexao()


            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            ' Garante que a conexão está fechada antes de iniciar a transação.
            Me.BDados.FecharConexao()

            ' Inicia transação.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão.
                Me.BDados.AbrirConexao()

                UsuarioClienteBO.DefinirBDados(Me.BDados)
                UsuarioClienteBO._salvar()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission rather than "Incluir". The Finally block closes the
    ''' connection before the caller receives the new BO, which stays bound to BDados.
    ''' </summary>
    Public Function Novo() As UsuarioClienteBO
        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            Return New UsuarioClienteBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Runs without a TransactionScope, so the insert is not wrapped in a transaction here. It
    ''' returns whatever Int32 the BO's _incluir produces.
    ''' </summary>
    Public Function Incluir(ByRef UsuarioCliente As UsuarioClienteBO) As Int32

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            UsuarioCliente.DefinirBDados(Me.BDados)

            Return UsuarioCliente._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Calls _alterar directly, with no TransactionScope, unlike Salvar, which calls _salvar inside
    ''' one.
    ''' </summary>
    Public Sub Alterar(ByRef UsuarioCliente As UsuarioClienteBO)

        Try
            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If

            UsuarioCliente.DefinirBDados(Me.BDados)
            UsuarioCliente._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try

    End Sub

    ' Exclui um objeto da business.
    Public Sub Excluir(ByRef UsuarioClienteBO As List(Of UsuarioClienteBO), Optional IcSincronizando As Boolean = False)
        ' Deletes every item in the list inside one new transaction. A failure on any item skips
        ' Complete and rolls back the deletes already made. There is no FoiAtualizado filter, so
        ' every item is deleted.
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Garante que a conexão está fechada antes de iniciar a transação.
            Me.BDados.FecharConexao()

            ' Inicia transação.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão.
                Me.BDados.AbrirConexao()

                ' Each item is rebound to this BDados first, so all the deletes share the
                ' connection opened inside the scope.
                For Each UsuarioCliente As UsuarioClienteBO In UsuarioClienteBO

                    ' Chama o método para excluir.
                    UsuarioCliente.DefinirBDados(Me.BDados)
                    UsuarioCliente._excluir()

                Next

                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ' Exclui um objeto da business.
    Public Sub Excluir(ByRef UsuarioClienteBO As UsuarioClienteBO, Optional IcSincronizando As Boolean = False)
        ' Same close, reopen and complete order as the list overload, applied to one item.
        Try

            Me.BDados.AbrirConexao()

            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' Garante que a conexão está fechada antes de iniciar a transação.
            Me.BDados.FecharConexao()

            ' Inicia transação.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' Abre conexão.
                Me.BDados.AbrirConexao()

                ' Chama o método para excluir.
                UsuarioClienteBO.DefinirBDados(Me.BDados)
                UsuarioClienteBO._excluir()

                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the acting user through Contexto before deciding, so BDados must already be open;
    ''' every caller opens it or, for the Friend reads, relies on its caller. The result depends on
    ''' dsMetodo alone.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim adminAux = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        ' The five known operation names return True. For example, "Excluir" gives True, while any
        ' other string, such as "Exportar", throws ErroGenericoException instead of returning
        ' False.
        Select Case dsMetodo
            Case "Consultar"
                adminAux = True
            Case "Incluir"
                adminAux = True
            Case "Alterar"
                adminAux = True
            Case "Excluir"
                adminAux = True
            Case "Imprimir"
                adminAux = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return adminAux
    End Function

End Class
