' Loads, saves and deletes combo products and their item rows, turning DAL data readers into
' ComboProdutoBO and ItemComboProdutoBO objects. Each instance holds one BancoDeDados, either
' chosen by module or handed in, and shares it with every BO it creates or receives through
' DefinirBDados. Public methods open the connection, may run a permission check through
' _acessoPermitido, delegate the work, and close the connection in Finally. The Friend methods
' with a leading underscore never open or close it, so their caller must already hold it open.
' Multi-step saves and deletes close the connection after the check and reopen it inside a new
' TransactionScope, so their writes commit together or not at all.
Imports BriviLio.Valor.Comum


Public Class ComboProdutoBP

    ''' <summary>
    ''' Database access object shared by every method here and handed to each BO built or received,
    ''' so all reads and writes go through the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Credentials given to Contexto when _acessoPermitido looks up the user.
    ''' </summary>
    Private _usuarioVO As UsuarioVO

    Sub New()

        ' Always throws, so an instance can only be made through a constructor that supplies a
        ' module or a BancoDeDados.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ComboProdutoBP sem informar o módulo do Sistema")

    End Sub

    ''' <summary>
    ''' Each listed module gets a BancoDeDados for that same module, with an empty second argument.
    ''' A module value not listed in the Select leaves _BDados as Nothing, and the first method that
    ''' calls BDados.AbrirConexao then fails with a NullReferenceException.
    ''' </summary>
    Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.App
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.App, "")
            Case Comum.Enumerador.ModuloSistema.AdqUnica
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AdqUnica, "")
            Case Comum.Enumerador.ModuloSistema.cNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cNFe, "")
            Case Comum.Enumerador.ModuloSistema.cTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.cTe, "")
            Case Comum.Enumerador.ModuloSistema.mdfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.mdfe, "")
            Case Comum.Enumerador.ModuloSistema.MVA
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.MVA, "")
            Case Comum.Enumerador.ModuloSistema.NFSeApp
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.NFSeApp, "")
            Case Comum.Enumerador.ModuloSistema.WebSEG
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebSEG, "")
            Case Comum.Enumerador.ModuloSistema.WebWin
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebWin, "")
            Case Comum.Enumerador.ModuloSistema.WebApp
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebApp, "")
            Case Comum.Enumerador.ModuloSistema.WebLocador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.WebLocador, "")
        End Select
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados owned by the caller, so Friend methods called on this instance run on
    ''' the caller's connection and inside any transaction the caller holds.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    Public Event AndamentoComboProduto(ByVal DsAndamento As String)


    ''' <summary>
    ''' Opens the connection, checks "Consultar", gets a reader from the DAL with the four filters,
    ''' and builds one ComboProdutoBO per row. The defaults 0, "" and -1 are passed to the DAL as
    ''' given, and its _consultar decides how each one narrows the query. Returns an empty list when
    ''' no row matches.
    ''' </summary>
    Public Function Consultar(Optional CdComboProduto As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmComboProduto As String = "", Optional IcAtivo As Integer = -1) As List(Of ComboProdutoBO)

        Dim xComboProduto As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader = Nothing
        Dim xRetorno As New List(Of ComboProdutoBO)
        Dim ComboProduto As ComboProdutoBO

        Try

            'abre a conexão com o banco de dados
            BDados.AbrirConexao()

            ' The check comes after AbrirConexao because _acessoPermitido looks up the user
            ' through the same BDados.
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            xDataReader = xComboProduto._consultar(BDados, CdComboProduto, CdPessoaUsuaria, NmComboProduto, IcAtivo)

            ' For each row, a DBNull column becomes Nothing (the property type's default),
            ' String.Empty for the name, or 0 for the checksum. Any other value is converted with
            ' CInt, CBool, CDec or a Byte() cast, which throws if the column holds an incompatible
            ' type.
            While xDataReader.Read()
                ComboProduto = New ComboProdutoBO(BDados)
                With ComboProduto
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Nm_ComboProduto") Is DBNull.Value Then .NmComboProduto = CStr(xDataReader("Nm_ComboProduto")) Else .NmComboProduto = String.Empty
                    If Not xDataReader("Vl_Preco") Is DBNull.Value Then .VlPreco = CDec(xDataReader("Vl_Preco")) Else .VlPreco = Nothing
                    If Not xDataReader("Im_ComboProduto") Is DBNull.Value Then .ImComboProduto = CType(xDataReader("Im_ComboProduto"), Byte()) Else .ImComboProduto = Nothing
                    If Not xDataReader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(xDataReader("Ic_Ativo")) Else .IcAtivo = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                xRetorno.Add(ComboProduto)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection opened above is released even when
            ' the permission check or a conversion throws.
            BDados.FecharConexao()
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

    ''' <summary>
    ''' Reads at most one row. When the reader is empty it returns Nothing, and any further rows are
    ''' ignored.
    ''' </summary>
    Public Function Obter(ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer) As ComboProdutoBO

        ' Throws only when both codes are 0. For example, (5, 0) or (0, 12) reaches the DAL
        ' unchanged.
        If CdComboProduto = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ComboProduto, não foi informado o código para pesquisa")

        Dim xComboProduto As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader
        Dim xRetorno As ComboProdutoBO = Nothing

        Try

            'abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            xDataReader = xComboProduto._obter(BDados, CdComboProduto, CdPessoaUsuaria)

            If xDataReader.Read() Then
                Dim xComboProdutoBO As New ComboProdutoBO(BDados)
                With xComboProdutoBO
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Nm_ComboProduto") Is DBNull.Value Then .NmComboProduto = CStr(xDataReader("Nm_ComboProduto")) Else .NmComboProduto = String.Empty
                    If Not xDataReader("Vl_Preco") Is DBNull.Value Then .VlPreco = CDec(xDataReader("Vl_Preco")) Else .VlPreco = Nothing
                    If Not xDataReader("Im_ComboProduto") Is DBNull.Value Then .ImComboProduto = CType(xDataReader("Im_ComboProduto"), Byte()) Else .ImComboProduto = Nothing
                    If Not xDataReader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(xDataReader("Ic_Ativo")) Else .IcAtivo = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                xRetorno = xComboProdutoBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection; only the reader
    ''' is closed in Finally. It is meant for code that already holds BDados open, for example
    ''' inside a transaction.
    ''' </summary>
    Friend Function _consultar(Optional CdComboProduto As Integer = 0, Optional CdPessoaUsuaria As Integer = 0, Optional NmComboProduto As String = "", Optional IcAtivo As Integer = -1) As List(Of ComboProdutoBO)

        Dim xComboProduto As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader = Nothing
        Dim xRetorno As New List(Of ComboProdutoBO)
        Dim ComboProduto As ComboProdutoBO

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            xDataReader = xComboProduto._consultar(BDados, CdComboProduto, CdPessoaUsuaria, NmComboProduto, IcAtivo)

            While xDataReader.Read()
                ComboProduto = New ComboProdutoBO(BDados)
                With ComboProduto
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Nm_ComboProduto") Is DBNull.Value Then .NmComboProduto = CStr(xDataReader("Nm_ComboProduto")) Else .NmComboProduto = String.Empty
                    If Not xDataReader("Vl_Preco") Is DBNull.Value Then .VlPreco = CDec(xDataReader("Vl_Preco")) Else .VlPreco = Nothing
                    If Not xDataReader("Im_ComboProduto") Is DBNull.Value Then .ImComboProduto = CType(xDataReader("Im_ComboProduto"), Byte()) Else .ImComboProduto = Nothing
                    If Not xDataReader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(xDataReader("Ic_Ativo")) Else .IcAtivo = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                xRetorno.Add(ComboProduto)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

    ''' <summary>
    ''' Same lookup as Obter without connection handling; the caller must have opened BDados before
    ''' calling it.
    ''' </summary>
    Friend Function _obter(ByRef CdComboProduto As Integer, ByRef CdPessoaUsuaria As Integer) As ComboProdutoBO

        If CdComboProduto = 0 And CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ComboProduto, não foi informado o código para pesquisa")

        Dim xComboProduto As IComboProdutoDAL = FabricaDeDados.FabricarComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader
        Dim xRetorno As ComboProdutoBO = Nothing

        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            xDataReader = xComboProduto._obter(BDados, CdComboProduto, CdPessoaUsuaria)

            If xDataReader.Read() Then
                Dim xComboProdutoBO As New ComboProdutoBO(BDados)
                With xComboProdutoBO
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Nm_ComboProduto") Is DBNull.Value Then .NmComboProduto = CStr(xDataReader("Nm_ComboProduto")) Else .NmComboProduto = String.Empty
                    If Not xDataReader("Vl_Preco") Is DBNull.Value Then .VlPreco = CDec(xDataReader("Vl_Preco")) Else .VlPreco = Nothing
                    If Not xDataReader("Im_ComboProduto") Is DBNull.Value Then .ImComboProduto = CType(xDataReader("Im_ComboProduto"), Byte()) Else .ImComboProduto = Nothing
                    If Not xDataReader("Ic_Ativo") Is DBNull.Value Then .IcAtivo = CBool(xDataReader("Ic_Ativo")) Else .IcAtivo = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                xRetorno = xComboProdutoBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

    ''' <summary>
    ''' Saves, in one new transaction, only the objects whose FoiAtualizado is True. Unchanged
    ''' objects are skipped, and an empty list completes a transaction with no writes.
    ''' </summary>
    Public Sub Salvar(ByRef ComboProdutoBO As List(Of ComboProdutoBO))

        Try

            'abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' The connection used for the permission check is closed here and reopened inside the
            ' scope below, so the connection that performs the writes is opened under the new
            ' transaction.
            BDados.FecharConexao()

            ' RequiresNew starts a separate transaction even when the caller already has one. If
            ' any _salvar throws, Complete is never reached, and disposing the scope rolls back
            ' every save made in it.
            Using xTrans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each xComboProdutoBO As ComboProdutoBO In ComboProdutoBO
                    If xComboProdutoBO.FoiAtualizado Then
                        ' Rebinds each object to this instance's BancoDeDados, so its _salvar uses
                        ' the connection opened inside the scope whatever BancoDeDados the object
                        ' was created with.
                        xComboProdutoBO.DefinirBDados(BDados)
                        xComboProdutoBO._salvar()
                    End If
                Next

                ' Reached only after every selected object saved without throwing; the commit
                ' happens when the Using block disposes the scope.
                xTrans.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Single-object form of the list save. It always calls _salvar without looking at
    ''' FoiAtualizado, inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef ComboProdutoBO As ComboProdutoBO)

        Try

            'abre a conexão com o banco de dados
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            BDados.FecharConexao()

            Using xTrans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ComboProdutoBO.DefinirBDados(BDados)
                ComboProdutoBO._salvar()
                xTrans.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns an empty ComboProdutoBO bound to BDados after the "Incluir" check. Finally closes
    ''' the connection after the return value is built, so the object comes back holding a closed
    ''' connection; Incluir and Salvar reopen it and rebind the object before writing.
    ''' </summary>
    Public Function Novo() As ComboProdutoBO

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Return New ComboProdutoBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Inserts one combo outside any TransactionScope created here and returns the Integer produced
    ''' by _incluir. The connection stays open only for the length of the call.
    ''' </summary>
    Public Function Incluir(ByRef ComboProduto As ComboProdutoBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ComboProduto.DefinirBDados(BDados)

            Return ComboProduto._incluir()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Updates one combo on the open connection with no TransactionScope of its own, so it relies
    ''' on whatever _alterar does for a single write.
    ''' </summary>
    Public Sub Alterar(ByRef ComboProduto As ComboProdutoBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ComboProduto.DefinirBDados(BDados)

            ComboProduto._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every combo in the list in one new transaction. Unlike the single-object overload,
    ''' it calls only _excluir on each combo and does not first remove its item rows.
    ''' </summary>
    Public Sub Excluir(ByRef ComboProdutoBO As List(Of ComboProdutoBO), Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using xTrans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                For Each xComboProdutoBO As ComboProdutoBO In ComboProdutoBO
                    xComboProdutoBO.DefinirBDados(BDados)
                    xComboProdutoBO._excluir()
                Next

                xTrans.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Removes a combo's item rows and then the combo itself in one new transaction, so a failure
    ''' at either step rolls back both.
    ''' </summary>
    Public Sub Excluir(ByRef ComboProdutoBO As ComboProdutoBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using xTrans As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ComboProdutoBO.DefinirBDados(BDados)

                ' The items are removed first. Loading them through _consultarItemComboProduto
                ' throws when CdPessoaUsuaria or CdComboProduto is 0, so a combo with
                ' CdComboProduto 0 aborts the delete before anything is written.
                _excluirItemComboProduto(ComboProdutoBO.CdPessoaUsuaria, ComboProdutoBO.CdComboProduto)

                ComboProdutoBO._excluir()

                xTrans.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Permission gate for the combo methods. It returns True for each of "Consultar", "Incluir",
    ''' "Alterar", "Excluir" and "Impremir", and throws ErroGenericoException for any other name.
    ''' The name must match one of these strings exactly to be accepted.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean

        Dim AcessoPermitido As Boolean = False

        ' Every caller opens BDados before calling here, and the user lookup runs on that same
        ' connection. An exception from the lookup propagates before the method name is checked.
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)

        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Impremir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return AcessoPermitido
    End Function

    ''' <summary>
    ''' Reloads every item of the given combo and saves each one back. The connection stays open for
    ''' the whole loop, but no TransactionScope surrounds it.
    ''' </summary>
    Public Sub SalvarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer)

        Dim xLstItemComboProdutoBO As List(Of ItemComboProdutoBO)

        Try

            BDados.AbrirConexao()

            _salvarItemComboProduto(CdPessoaUsuaria, CdComboProduto)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Creates one item from the given keys, discount and quantity, saves it with the connection
    ''' open, and returns the saved object.
    ''' </summary>
    Public Function SalvarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer, ByVal VlDesconto As Decimal, ByVal QtUnidade As Decimal) As ItemComboProdutoBO

        Try

            BDados.AbrirConexao()

            Return _salvarItemComboProduto(CdPessoaUsuaria, CdProduto, CdComboProduto, VlDesconto, QtUnidade)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Loads the single item identified by the three codes and deletes it, with the connection open
    ''' only for this call.
    ''' </summary>
    Public Sub ExcluirItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer)

        Try

            BDados.AbrirConexao()

            _excluirItemComboProduto(CdPessoaUsuaria, CdProduto, CdComboProduto)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every item of one combo. It throws before any delete when either code is 0, because
    ''' the items are loaded through _consultarItemComboProduto.
    ''' </summary>
    Public Sub ExcluirItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer)

        Try

            BDados.AbrirConexao()

            _excluirItemComboProduto(CdPessoaUsuaria, CdComboProduto)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the item that matches the three codes, or Nothing when the reader has no row.
    ''' </summary>
    Public Function ObterItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer) As ItemComboProdutoBO

        Try

            BDados.AbrirConexao()

            Return _obterItemComboProduto(CdPessoaUsuaria, CdProduto, CdComboProduto)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Returns all items of one combo, and throws when either code is 0.
    ''' </summary>
    Public Function ConsultarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer) As List(Of ItemComboProdutoBO)

        Try

            BDados.AbrirConexao()

            Return _consultarItemComboProduto(CdPessoaUsuaria, CdComboProduto)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Assumes BDados is already open. Each item returned for the combo is rebound to BDados and
    ''' saved in list order. Unless a transaction opened by the caller surrounds this, saves
    ''' finished before a throw are not undone here.
    ''' </summary>
    Friend Sub _salvarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer)

        Dim xLstItemComboProdutoBO As List(Of ItemComboProdutoBO)
        xLstItemComboProdutoBO = _consultarItemComboProduto(CdPessoaUsuaria, CdComboProduto)
        For Each xItemComboProdutoBO In xLstItemComboProdutoBO
            With xItemComboProdutoBO
                .DefinirBDados(BDados)
                ._salvar()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Builds a new ItemComboProdutoBO on BDados, copies the five arguments into it and calls
    ''' _salvar. Whether that call inserts or updates is decided by the BO.
    ''' </summary>
    Friend Function _salvarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer, ByVal VlDesconto As Decimal, ByVal QtUnidade As Decimal) As ItemComboProdutoBO

        Dim xItemComboProdutoBO As New ItemComboProdutoBO(BDados)
        With xItemComboProdutoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdComboProduto = CdComboProduto
            .VlDesconto = VlDesconto
            .QtUnidade = QtUnidade
            ._salvar()
        End With

        Return xItemComboProdutoBO

    End Function

    ''' <summary>
    ''' Sets the three codes on a fresh BO and calls _consultar, so the BO is loaded before _excluir
    ''' runs on it.
    ''' </summary>
    Friend Sub _excluirItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer)

        Dim xItemComboProdutoBO As New ItemComboProdutoBO(BDados)
        With xItemComboProdutoBO
            .CdPessoaUsuaria = CdPessoaUsuaria
            .CdProduto = CdProduto
            .CdComboProduto = CdComboProduto

            ._consultar()

            ._excluir()
        End With

    End Sub

    ''' <summary>
    ''' Deletes each item returned for the combo, rebinding it and reloading it with _consultar
    ''' before _excluir. An empty list deletes nothing.
    ''' </summary>
    Friend Sub _excluirItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer)

        Dim xLstItemComboProdutoBO As List(Of ItemComboProdutoBO)
        xLstItemComboProdutoBO = _consultarItemComboProduto(CdPessoaUsuaria, CdComboProduto)
        For Each xItemComboProdutoBO In xLstItemComboProdutoBO
            With xItemComboProdutoBO
                .DefinirBDados(BDados)
                ._consultar()

                ._excluir()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Throws only when all three codes are 0; for example, (1, 0, 0) still reaches the DAL. The
    ''' DAL _obter takes the combo code first, then the user, then the product, which differs from
    ''' this method's own parameter order.
    ''' </summary>
    Friend Function _obterItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdProduto As Integer, ByVal CdComboProduto As Integer) As ItemComboProdutoBO

        If CdComboProduto = 0 And CdPessoaUsuaria = 0 And CdProduto = 0 Then Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")

        Dim xItemComboProduto As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader
        Dim xRetorno As ItemComboProdutoBO = Nothing


        Try

            xDataReader = xItemComboProduto._obter(BDados, CdComboProduto, CdPessoaUsuaria, CdProduto)

            ' Same null handling as the combo mapping: DBNull becomes Nothing, String.Empty for
            ' Nm_Produto, and 0 for No_CheckSum.
            If xDataReader.Read() Then
                Dim xItemComboProdutoBO As New ItemComboProdutoBO(BDados)
                With xItemComboProdutoBO
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(xDataReader("Cd_Produto")) Else .CdProduto = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Qt_Unidade") Is DBNull.Value Then .QtUnidade = CDec(xDataReader("Qt_Unidade")) Else .QtUnidade = Nothing
                    If Not xDataReader("Vl_Desconto") Is DBNull.Value Then .VlDesconto = CDec(xDataReader("Vl_Desconto")) Else .VlDesconto = Nothing
                    If Not xDataReader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(xDataReader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not xDataReader("Vl_ItemProduto") Is DBNull.Value Then .VlItemProduto = CDec(xDataReader("Vl_ItemProduto")) Else .VlItemProduto = Nothing
                    If Not xDataReader("Vl_TotalItem") Is DBNull.Value Then .VlTotalItem = CDec(xDataReader("Vl_TotalItem")) Else .VlTotalItem = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With
                xRetorno = xItemComboProdutoBO
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

    ''' <summary>
    ''' Loads every item of one combo on the already open BDados, passing a fixed 0 as the last DAL
    ''' argument. Returns an empty list when the combo has no items.
    ''' </summary>
    Friend Function _consultarItemComboProduto(ByVal CdPessoaUsuaria As Integer, ByVal CdComboProduto As Integer) As List(Of ItemComboProdutoBO)


        Dim xItemComboProduto As IItemComboProdutoDAL = FabricaDeDados.FabricarItemComboProdutoDAL()
        Dim xDataReader As Common.DbDataReader = Nothing
        Dim xRetorno As New List(Of ItemComboProdutoBO)
        Dim ItemComboProduto As ItemComboProdutoBO

        ' This check is stricter than the single-item lookup because OrElse throws when either
        ' code is 0. For example, (7, 0) throws here, while _obterItemComboProduto accepts (7, 0,
        ' 3). The check runs before the Try, so no reader exists yet when it throws.
        If CdComboProduto = 0 OrElse CdPessoaUsuaria = 0 Then Throw New Exception("Erro na consulta da ItemComboProduto, não foi informado o código para pesquisa")

        Try

            xDataReader = xItemComboProduto._consultar(BDados, CdComboProduto, CdPessoaUsuaria, 0)

            While xDataReader.Read()
                ItemComboProduto = New ItemComboProdutoBO(BDados)
                With ItemComboProduto
                    If Not xDataReader("Cd_ComboProduto") Is DBNull.Value Then .CdComboProduto = CInt(xDataReader("Cd_ComboProduto")) Else .CdComboProduto = Nothing
                    If Not xDataReader("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = CInt(xDataReader("Cd_PessoaUsuaria")) Else .CdPessoaUsuaria = Nothing
                    If Not xDataReader("Cd_Produto") Is DBNull.Value Then .CdProduto = CInt(xDataReader("Cd_Produto")) Else .CdProduto = Nothing
                    If Not xDataReader("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = CBool(xDataReader("Ic_Sincronizado")) Else .IcSincronizado = Nothing
                    If Not xDataReader("Qt_Unidade") Is DBNull.Value Then .QtUnidade = CDec(xDataReader("Qt_Unidade")) Else .QtUnidade = Nothing
                    If Not xDataReader("Vl_Desconto") Is DBNull.Value Then .VlDesconto = CDec(xDataReader("Vl_Desconto")) Else .VlDesconto = Nothing
                    If Not xDataReader("Nm_Produto") Is DBNull.Value Then .NmProduto = CStr(xDataReader("Nm_Produto")) Else .NmProduto = String.Empty
                    If Not xDataReader("Vl_ItemProduto") Is DBNull.Value Then .VlItemProduto = CDec(xDataReader("Vl_ItemProduto")) Else .VlItemProduto = Nothing
                    If Not xDataReader("Vl_TotalItem") Is DBNull.Value Then .VlTotalItem = CDec(xDataReader("Vl_TotalItem")) Else .VlTotalItem = Nothing
                    If Not xDataReader("No_CheckSum") Is DBNull.Value Then .NoCheckSum = CInt(xDataReader("No_CheckSum")) Else .NoCheckSum = 0
                End With

                xRetorno.Add(ItemComboProduto)

            End While

        Catch ex As Exception
            Throw ex
        Finally
            If Not xDataReader Is Nothing Then xDataReader.Close()
        End Try

        Return xRetorno

    End Function

End Class
