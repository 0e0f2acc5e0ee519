' Reads and writes ParametroLmc records, identified by a user-person code and a product code. Each
' public method opens the connection held in _BDados and runs _acessoPermitido with an operation
' name. Reads then go through an IParametroLmcDAL built by FabricaDeDados. Writes are done by the
' ParametroLmcBO itself, after it is handed the same BancoDeDados. The connection is closed in
' each Finally block. Saves and deletes run inside a RequiresNew TransactionScope. The Friend
' members _consultar and _obter leave connection handling to their caller.
Imports BriviLio.Valor.Comum


''' <summary>
''' Every member works through the _BDados and _usuarioVO pair that a constructor sets. No member
''' assigns either field afterwards, so one instance is tied to one connection wrapper and one user
''' for its whole life.
''' </summary>
Public Class ParametroLmcBP
    ''' <summary>
    ''' One connection wrapper is reused by every call on this instance. It is passed to each DAL
    ''' call and to each business object before that object reads or writes.
    ''' </summary>
    Private _BDados As BancoDeDados

    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    'INICIO DO EVENTO
    Public Event AndamentoParametroLmc(ByVal DsAndamento As String)
    'Fim do Evento

    Public Sub New()
        ' Construction without a module is refused, so a usable instance always comes from one of
        ' the other constructors and holds a module-bound BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ParametroLmcBP sem informar o módulo do Sistema")
    End Sub

    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)

        ' Each listed module creates a BancoDeDados for that same module, with an empty second
        ' argument. A module value that is not in this list leaves _BDados as Nothing.
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.PDV
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.PDV, "")
            Case Enumerador.ModuloSistema.Estoque
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Estoque, "")
            Case Enumerador.ModuloSistema.Faturamento
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Faturamento, "")
            Case Enumerador.ModuloSistema.Compras
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Compras, "")
            Case Enumerador.ModuloSistema.Financeiro
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Financeiro, "")
            Case Enumerador.ModuloSistema.Cobranca
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Cobranca, "")
            Case Enumerador.ModuloSistema.EDocs
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.EDocs, "")
            Case Enumerador.ModuloSistema.Servidor
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Servidor, "")
            Case Enumerador.ModuloSistema.Fiscal
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Contabil
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Contabil, "")
            Case Enumerador.ModuloSistema.Gerencial
                Me._BDados = New BancoDeDados(Enumerador.ModuloSistema.Gerencial, "")
        End Select

        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating a new one, so this instance and its
    ''' caller share one connection. This is the setup that the connection-free _consultar and
    ''' _obter rely on.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Every method reads the connection through this property rather than the field, so both
    ''' always refer to the same object.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Omitted codes arrive as 0, because Nothing for Int32 is 0, and are passed unchanged to the
    ''' DAL. How a 0 filters is decided there. The result is an empty list, not Nothing, when no row
    ''' matches.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdProduto As Int32 = Nothing) As Generic.List(Of ParametroLmcBO)
        'Instanciar a classe DAL
        Dim vDAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        'Cria o SQLDataReader
        Dim SQLDataReader As Data.Common.DbDataReader = Nothing
        'Cria uma coleção de ParametroLmc
        Dim colParametroLmc As New Generic.List(Of ParametroLmcBO)

        ' The connection is opened before the permission check because _acessoPermitido loads the
        ' user through Contexto with BDados.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            'Carrega a lista de ParametroLmc

            SQLDataReader = vDAL._consultar(BDados, CdPessoaUsuaria, CdProduto)

            'lê todos os registros do SQLDataReader
            While SQLDataReader.Read
                'Instancia um objeto de negócio e joga para a colecao
                Dim objParametroLmcBO As New ParametroLmcBO(BDados)
                ' Each nullable column is mapped to a fallback. The two codes become 0,
                ' Ds_Observacao becomes an empty string, and the flag and checksum become Nothing.
                ' For example, a row with Ds_Observacao NULL yields DsObservacao = "".
                With objParametroLmcBO

                    If Not SQLDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not SQLDataReader.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not SQLDataReader.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = SQLDataReader.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not SQLDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not SQLDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                ' Each row gets its own business object bound to BDados, so it can later be saved
                ' or deleted by itself.
                colParametroLmc.Add(objParametroLmcBO)

            End While
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
            ' The reader is still Nothing when the permission check throws before the DAL call,
            ' hence the check before closing.
            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If
        End Try
        Return colParametroLmc

    End Function

    'Obtem uma ParametroLmc
    Public Function Obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ParametroLmcBO

        ' Because Int32 Nothing equals 0, the call is rejected only when both codes are 0. For
        ' example, (0, 15) or (7, 0) still reach the DAL.
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing Then
            Throw New Exception("Erro na consulta da ParametroLmc, não foi informado o código para pesquisa")
        End If

        'Instanciar a classe DAL
        Dim vDAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        'Cria o SQLDataReader
        Dim SQLDataReader As Data.Common.DbDataReader = Nothing
        'Cria o objeto de negócio zerado
        Dim objParametroLmcBO As ParametroLmcBO = Nothing

        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            SQLDataReader = vDAL._obter(BDados, CdPessoaUsuaria, CdProduto)

            ' Only the first returned row is read. When the DAL returns no rows, the method
            ' returns Nothing, so callers must test for it.
            If SQLDataReader.Read Then
                'Instancia um objeto de negócio

                objParametroLmcBO = New ParametroLmcBO(BDados)
                With objParametroLmcBO

                    If Not SQLDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not SQLDataReader.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not SQLDataReader.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = SQLDataReader.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not SQLDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not SQLDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If
        End Try
        Return objParametroLmcBO

    End Function

    'Consulta uma coleção de ParametroLmcs
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Int32 = Nothing, Optional ByVal CdProduto As Int32 = Nothing) As Generic.List(Of ParametroLmcBO)
        'Instanciar a classe DAL
        Dim vDAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        'Cria o SQLDataReader
        Dim SQLDataReader As Data.Common.DbDataReader = Nothing
        'Cria uma coleção de ParametroLmc
        Dim colParametroLmc As New Generic.List(Of ParametroLmcBO)

        ' Unlike Consultar, this neither opens nor closes the connection on BDados. Connection
        ' state stays with the caller, and the Finally block only closes the reader.
        Try
            'Valida permissão de acesso
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            'Carrega a lista de ParametroLmc

            SQLDataReader = vDAL._consultar(BDados, CdPessoaUsuaria, CdProduto)

            'lê todos os registros do SQLDataReader
            While SQLDataReader.Read
                'Instancia um objeto de negócio e joga para a colecao
                Dim objParametroLmcBO As New ParametroLmcBO(BDados)
                With objParametroLmcBO

                    If Not SQLDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not SQLDataReader.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not SQLDataReader.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = SQLDataReader.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not SQLDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not SQLDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With
                colParametroLmc.Add(objParametroLmcBO)

            End While
        Catch ex As Exception
            ' The permission check still runs here, so a call with a name outside the accepted set
            ' would throw even on this internal path.
            Throw ex
        Finally
            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If
        End Try
        Return colParametroLmc

    End Function

    'Obtem uma ParametroLmc
    Friend Function _obter(ByRef CdPessoaUsuaria As Int32, ByRef CdProduto As Int32) As ParametroLmcBO

        ' Same rule as in Obter: both codes equal to 0 is the only rejected combination.
        If CdPessoaUsuaria = Nothing And CdProduto = Nothing Then
            Throw New Exception("Erro na consulta da ParametroLmc, não foi informado o código para pesquisa")
        End If

        'Instanciar a classe DAL
        Dim vDAL As IParametroLmcDAL = FabricaDeDados.FabricarParametroLmcDAL()
        'Cria o SQLDataReader
        Dim SQLDataReader As Data.Common.DbDataReader = Nothing
        'Cria o objeto de negócio zerado
        Dim objParametroLmcBO As ParametroLmcBO = Nothing

        Try
            'Valida permissão de acesso
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            SQLDataReader = vDAL._obter(BDados, CdPessoaUsuaria, CdProduto)

            ' Reads a single row only. With no connection handling here, the returned object stays
            ' bound to the caller's BancoDeDados.
            If SQLDataReader.Read Then
                'Instancia um objeto de negócio

                objParametroLmcBO = New ParametroLmcBO(BDados)
                With objParametroLmcBO

                    If Not SQLDataReader.Item("Cd_PessoaUsuaria") Is DBNull.Value Then
                        .CdPessoaUsuaria = SQLDataReader.Item("Cd_PessoaUsuaria")
                    Else
                        .CdPessoaUsuaria = Nothing
                    End If

                    If Not SQLDataReader.Item("Cd_Produto") Is DBNull.Value Then
                        .CdProduto = SQLDataReader.Item("Cd_Produto")
                    Else
                        .CdProduto = Nothing
                    End If

                    If Not SQLDataReader.Item("Ds_Observacao") Is DBNull.Value Then
                        .DsObservacao = SQLDataReader.Item("Ds_Observacao")
                    Else
                        .DsObservacao = String.Empty
                    End If

                    If Not SQLDataReader.Item("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = SQLDataReader.Item("Ic_Sincronizado")
                    Else
                        .IcSincronizado = Nothing
                    End If

                    If Not SQLDataReader.Item("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = SQLDataReader.Item("No_CheckSum")
                    Else
                        .NoCheckSum = Nothing
                    End If

                End With

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not SQLDataReader Is Nothing Then
                SQLDataReader.Close()
            End If
        End Try
        Return objParametroLmcBO

    End Function

    'Salva uma coleção de ParametroLmcs
    Public Sub Salvar(ByRef ParametroLmcBO As Generic.List(Of ParametroLmcBO))


        ' The connection is opened only for the permission check and closed again before the
        ' transaction scope starts.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'fecha
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction whatever the caller has open. Reopening the
            ' connection inside the scope lets it take part in that transaction. If any _salvar
            ' throws, Complete is skipped and disposing the scope rolls back the rows saved
            ' earlier in the loop.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abro conexao
                BDados.AbrirConexao()
                'Salva cada ParametroLmc individualmente
                For Each objParametroLmcBO As ParametroLmcBO In ParametroLmcBO
                    ' Only objects flagged FoiAtualizado are written. A list of 4 with 1 flagged
                    ' makes a single _salvar call. A list with none flagged still opens and
                    ' completes an empty scope.
                    If objParametroLmcBO.FoiAtualizado Then
                        ' The object is rebound before it writes, so _salvar uses the connection
                        ' opened inside the scope rather than the BancoDeDados it was created
                        ' with.
                        objParametroLmcBO.DefinirBDados(BDados)
                        objParametroLmcBO._salvar()
                    End If
                Next
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    'Salva uma ParametroLmc
    Public Sub Salvar(ByRef ParametroLmcBO As ParametroLmcBO)


        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            'fecha
            BDados.FecharConexao()
            ' Same sequence as the list overload: check permission, close, then reopen inside a
            ' new scope. A failing _salvar leaves the row uncommitted.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abro conexao
                BDados.AbrirConexao()
                ' Rebinding is required here too, because the object may have come from another
                ' BancoDeDados, for example one loaded by a different ParametroLmcBP.
                ParametroLmcBO.DefinirBDados(BDados)
                ParametroLmcBO._salvar()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "Alterar" name, not "Incluir". The returned object is bound to BDados. The
    ''' Finally block closes the connection after the object has been built.
    ''' </summary>
    Public Function Novo() As ParametroLmcBO
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ParametroLmcBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    'Inclui uma ParametroLmc
    Public Function Incluir(ByRef ParametroLmc As ParametroLmcBO) As Int32
        ' Runs without a TransactionScope on the connection opened for the permission check. It
        ' returns whatever Int32 _incluir produces.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If

            ParametroLmc.DefinirBDados(BDados)
            Return ParametroLmc._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Function

    'Altera uma ParametroLmc
    Public Sub Alterar(ByRef ParametroLmc As ParametroLmcBO)
        ' Like Incluir, this has no transaction scope. _alterar runs directly on the connection
        ' opened for the permission check.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If


            ParametroLmc.DefinirBDados(BDados)
            ParametroLmc._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    'Exclui uma coleção de ParametroLmcs
    Public Sub Excluir(ByRef ParametroLmcBO As Generic.List(Of ParametroLmcBO), Optional ByVal IcSincronizando As Boolean = Nothing)
        ' Unlike Salvar, every object in the list is deleted, whatever its FoiAtualizado value.
        ' All deletions share one RequiresNew scope, so a failure on the third item also rolls
        ' back the first two.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()

            ' The connection was closed just before this point, so the one opened inside the scope
            ' is the one used by every _excluir call.
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abro conexao
                BDados.AbrirConexao()
                'Exclui cada ParametroLmc individualmente
                For Each objParametroLmcBO As ParametroLmcBO In ParametroLmcBO
                    objParametroLmcBO.DefinirBDados(BDados)
                    objParametroLmcBO._excluir()
                Next

                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    'Exclui uma ParametroLmc
    Public Sub Excluir(ByRef ParametroLmcBO As ParametroLmcBO, Optional ByVal IcSincronizando As Boolean = Nothing)
        ' Same pattern as the list overload, for a single object: permission check, close, then
        ' reopen inside a new scope.
        Try
            'Abre a conexão com o banco de dados
            BDados.AbrirConexao()
            'Valida permissão de acesso
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            'Fecha
            BDados.FecharConexao()
            Using transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                'Abro conexao
                BDados.AbrirConexao()

                ' The object is rebound to the connection opened inside the scope before it
                ' deletes itself.
                ParametroLmcBO.DefinirBDados(BDados)
                ParametroLmcBO._excluir()
                transacao.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            'Fecha a conexão com o banco de dados
            BDados.FecharConexao()
        End Try
    End Sub

    'Métodos privados da Classe
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        ' Loads the user through Contexto first, so a failure there surfaces before the operation
        ' name is examined. Each of the five listed names returns True. Any other name throws
        ' ErroGenericoException, so the result is never False. The names must match exactly as
        ' written, including "Impremir".
        Dim retorno As Boolean = False

        ' Every public caller opens BDados before reaching this point, so this lookup runs while
        ' the connection is open.
        Dim objContUsuarioBP As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        'valida a permissão do usuário
        Select Case dsMetodo
            Case "Consultar"
                retorno = True
            Case "Incluir"
                retorno = True
            Case "Alterar"
                retorno = True
            Case "Excluir"
                retorno = True
            Case "Impremir"
                retorno = True
            Case Else
                ' The message combines the unrecognised name with a support hint. For example,
                ' "Imprimir" would fail here, because only "Impremir" is listed.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select


        Return retorno

    End Function

End Class
