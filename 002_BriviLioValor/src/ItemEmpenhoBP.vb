''' <summary>
''' Business-layer access point for item records keyed by client, user, empenho id and item number:
''' it reads rows through an IItemEmpenhoDAL obtained from FabricaDeDados and writes by delegating
''' to the ItemEmpenhoBO objects themselves. Every public method opens the shared BancoDeDados
''' connection, runs _acessoPermitido, does its work and closes the connection in Finally. The
''' Friend _consultar and _obter skip opening and closing, so a caller that already holds an open
''' connection can use them. Save and delete close the connection after the permission check and
''' reopen it inside a new TransactionScope, so that the connection is opened under the ambient
''' transaction.
''' </summary>
Public Class ItemEmpenhoBP
    ''' <summary>
    ''' Connection wrapper shared by this instance and by every ItemEmpenhoBO it creates or rebinds,
    ''' through the BO constructor or DefinirBDados.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User handed to Contexto._obterUsuario on every permission check. The constructors only store
    ''' this reference.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO
#Region "NOTIFICACAO"
    Public Event AndamentoItemEmpenho(ByVal DsAndamento As String)
#End Region
#Region "CONSTRUTOR"
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module (public constructor) or with
    ''' an existing BancoDeDados (Friend constructor).
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ItemEmpenhoBP sem informar o módulo do Sistema")
    End Sub
    ''' <summary>
    ''' Each case passes its own module value and an empty second argument to BancoDeDados. A module
    ''' value not listed here matches no case and leaves _BDados as Nothing, so the first
    ''' AbrirConexao call would fail with NullReferenceException.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As BriviLio.Valor.Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Financeiro, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comercial
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Comercial, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Seguranca, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabel
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Contabel, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Website
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Website, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFe, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.NFSe, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.CTe, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECF
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.ECF, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFe
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.MDFe, "")
            Case Is = BriviLio.Valor.Comum.Enumerador.ModuloSistema.Boleto
                _BDados = New BancoDeDados(BriviLio.Valor.Comum.Enumerador.ModuloSistema.Boleto, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub
#End Region
#Region "PROPRIEDADES"
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO() As BriviLio.Valor.Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so code in the same assembly can share one
    ''' connection, and any transaction around it, with this instance. The Friend _consultar and
    ''' _obter rely on that connection being open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BriviLio.Valor.Comum.BancoDeDados, ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

#Region "METODOS"
    ''' <summary>
    ''' Zero and empty defaults are forwarded to the DAL unchanged, and the DAL decides which of
    ''' them act as filters. Returns an empty list, not Nothing, when no row comes back.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdEmpenho As String = "", Optional ByVal NoItem As Byte = 0) As List(Of ItemEmpenhoBO)
        '-- cria os objetos locais
        Dim ItemEmpenhoDAL As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim DbRead As System.Data.Common.DbDataReader = Nothing
        Dim comCol As New List(Of ItemEmpenhoBO)

        '-- realiza a leitura
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through Contexto with this same BDados.
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DbRead = ItemEmpenhoDAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
            Do While DbRead.Read
                ' Each row gets a new BO bound to this instance's BDados, so later calls on that
                ' BO use the same connection wrapper.
                Dim objGenerico As New ItemEmpenhoBO(Me.BDados)
                With objGenerico
                    ' Every column is tested for DBNull before assignment. A NULL maps to 0, False
                    ' or String.Empty, so a row whose Nm_Produto is NULL yields NmProduto = ""
                    ' instead of an invalid-cast error.
                    If DbRead("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = DbRead("Cd_Cliente") Else .CdCliente = 0
                    If DbRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DbRead("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DbRead("Cd_Produto") IsNot DBNull.Value Then .CdProduto = DbRead("Cd_Produto") Else .CdProduto = 0
                    If DbRead("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DbRead("Ic_Sincronizado") Else .IcSincronizado = False
                    If DbRead("Id_Empenho") IsNot DBNull.Value Then .IdEmpenho = DbRead("Id_Empenho") Else .IdEmpenho = String.Empty
                    If DbRead("No_Item") IsNot DBNull.Value Then .NoItem = DbRead("No_Item") Else .NoItem = 0
                    If DbRead("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = DbRead("Qt_Unidade") Else .QtUnidade = 0
                    If DbRead("Vl_Unitario") IsNot DBNull.Value Then .VlUnitario = DbRead("Vl_Unitario") Else .VlUnitario = 0
                    If DbRead("Vl_Total") IsNot DBNull.Value Then .VlTotal = DbRead("Vl_Total") Else .VlTotal = 0
                    If DbRead("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = DbRead("Nm_Cliente") Else .NmCliente = String.Empty
                    If DbRead("Nm_Produto") IsNot DBNull.Value Then .NmProduto = DbRead("Nm_Produto") Else .NmProduto = String.Empty
                    If DbRead("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DbRead("No_CheckSum") Else .NoCheckSum = 0
                End With
                comCol.Add(objGenerico)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on both success and exception, so the connection is released even when
            ' the permission check or the DAL throws.
            Me.BDados.FecharConexao()
            If DbRead IsNot Nothing Then DbRead.Close()
        End Try

        Consultar = comCol
    End Function
    ''' <summary>
    ''' The guard throws only when all four keys are empty at once. For example, CdCliente = 5 with
    ''' the other three left at 0 or "" passes through to the DAL. Returns Nothing when no row
    ''' matches.
    ''' </summary>
    Public Function Obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As ItemEmpenhoBO
        '-- valida parametros obrigatorios
        If CdCliente = 0 And CdPessoaUsuaria = 0 And IdEmpenho = String.Empty And NoItem = 0 Then Throw New Exception("Erro na consulta da ItemEmpenho, não foi informado o código para pesquisa")

        '-- cria os objetos locais
        Dim ItemEmpenhoDAL As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim DbRead As System.Data.Common.DbDataReader = Nothing
        Dim objGenerico As ItemEmpenhoBO = Nothing

        '-- realiza a leitura
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DbRead = ItemEmpenhoDAL._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
            ' If rather than a loop: only the first row is mapped, and any further rows the DAL
            ' returns are ignored.
            If DbRead.Read Then
                objGenerico = New ItemEmpenhoBO(Me.BDados)
                With objGenerico
                    If DbRead("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = DbRead("Cd_Cliente") Else .CdCliente = 0
                    If DbRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DbRead("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DbRead("Cd_Produto") IsNot DBNull.Value Then .CdProduto = DbRead("Cd_Produto") Else .CdProduto = 0
                    If DbRead("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DbRead("Ic_Sincronizado") Else .IcSincronizado = False
                    If DbRead("Id_Empenho") IsNot DBNull.Value Then .IdEmpenho = DbRead("Id_Empenho") Else .IdEmpenho = String.Empty
                    If DbRead("No_Item") IsNot DBNull.Value Then .NoItem = DbRead("No_Item") Else .NoItem = 0
                    If DbRead("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = DbRead("Qt_Unidade") Else .QtUnidade = 0
                    If DbRead("Vl_Unitario") IsNot DBNull.Value Then .VlUnitario = DbRead("Vl_Unitario") Else .VlUnitario = 0
                    If DbRead("Vl_Total") IsNot DBNull.Value Then .VlTotal = DbRead("Vl_Total") Else .VlTotal = 0
                    If DbRead("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = DbRead("Nm_Cliente") Else .NmCliente = String.Empty
                    If DbRead("Nm_Produto") IsNot DBNull.Value Then .NmProduto = DbRead("Nm_Produto") Else .NmProduto = String.Empty
                    If DbRead("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DbRead("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
            If DbRead IsNot Nothing Then DbRead.Close()
        End Try

        Obter = objGenerico
    End Function

    ''' <summary>
    ''' Same row mapping as Consultar, but it never opens or closes the connection. The caller must
    ''' have BDados open before calling and stays responsible for closing it. Only the reader is
    ''' closed here.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCliente As Integer = 0, Optional ByVal CdPessoaUsuaria As Integer = 0, Optional ByVal IdEmpenho As String = "", Optional ByVal NoItem As Byte = 0) As List(Of ItemEmpenhoBO)
        '-- cria os objetos locais
        Dim ItemEmpenhoDAL As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim DbRead As System.Data.Common.DbDataReader = Nothing
        Dim comCol As New List(Of ItemEmpenhoBO)

        '-- realiza a leitura
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            DbRead = ItemEmpenhoDAL._consultar(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
            Do While DbRead.Read
                Dim objGenerico As New ItemEmpenhoBO(Me.BDados)
                With objGenerico
                    If DbRead("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = DbRead("Cd_Cliente") Else .CdCliente = 0
                    If DbRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DbRead("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DbRead("Cd_Produto") IsNot DBNull.Value Then .CdProduto = DbRead("Cd_Produto") Else .CdProduto = 0
                    If DbRead("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DbRead("Ic_Sincronizado") Else .IcSincronizado = False
                    If DbRead("Id_Empenho") IsNot DBNull.Value Then .IdEmpenho = DbRead("Id_Empenho") Else .IdEmpenho = String.Empty
                    If DbRead("No_Item") IsNot DBNull.Value Then .NoItem = DbRead("No_Item") Else .NoItem = 0
                    If DbRead("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = DbRead("Qt_Unidade") Else .QtUnidade = 0
                    If DbRead("Vl_Unitario") IsNot DBNull.Value Then .VlUnitario = DbRead("Vl_Unitario") Else .VlUnitario = 0
                    If DbRead("Vl_Total") IsNot DBNull.Value Then .VlTotal = DbRead("Vl_Total") Else .VlTotal = 0
                    If DbRead("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = DbRead("Nm_Cliente") Else .NmCliente = String.Empty
                    If DbRead("Nm_Produto") IsNot DBNull.Value Then .NmProduto = DbRead("Nm_Produto") Else .NmProduto = String.Empty
                    If DbRead("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DbRead("No_CheckSum") Else .NoCheckSum = 0
                End With
                comCol.Add(objGenerico)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            If DbRead IsNot Nothing Then DbRead.Close()
        End Try

        _consultar = comCol
    End Function
    ''' <summary>
    ''' Connection-neutral counterpart of Obter, with the same all-keys-empty guard and
    ''' first-row-only mapping. The caller manages AbrirConexao and FecharConexao.
    ''' </summary>
    Friend Function _obter(ByRef CdCliente As Integer, ByRef CdPessoaUsuaria As Integer, ByRef IdEmpenho As String, ByRef NoItem As Byte) As ItemEmpenhoBO
        '-- valida parametros obrigatorios
        If CdCliente = 0 And CdPessoaUsuaria = 0 And IdEmpenho = String.Empty And NoItem = 0 Then Throw New Exception("Erro na consulta da ItemEmpenho, não foi informado o código para pesquisa")

        '-- cria os objetos locais
        Dim ItemEmpenhoDAL As IItemEmpenhoDAL = FabricaDeDados.FabricarItemEmpenhoDAL
        Dim DbRead As System.Data.Common.DbDataReader = Nothing
        Dim objGenerico As ItemEmpenhoBO = Nothing

        '-- realiza a leitura
        Try
            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            DbRead = ItemEmpenhoDAL._obter(Me.BDados, CdCliente, CdPessoaUsuaria, IdEmpenho, NoItem)
            If DbRead.Read Then
                objGenerico = New ItemEmpenhoBO(Me.BDados)
                With objGenerico
                    If DbRead("Cd_Cliente") IsNot DBNull.Value Then .CdCliente = DbRead("Cd_Cliente") Else .CdCliente = 0
                    If DbRead("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = DbRead("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If DbRead("Cd_Produto") IsNot DBNull.Value Then .CdProduto = DbRead("Cd_Produto") Else .CdProduto = 0
                    If DbRead("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = DbRead("Ic_Sincronizado") Else .IcSincronizado = False
                    If DbRead("Id_Empenho") IsNot DBNull.Value Then .IdEmpenho = DbRead("Id_Empenho") Else .IdEmpenho = String.Empty
                    If DbRead("No_Item") IsNot DBNull.Value Then .NoItem = DbRead("No_Item") Else .NoItem = 0
                    If DbRead("Qt_Unidade") IsNot DBNull.Value Then .QtUnidade = DbRead("Qt_Unidade") Else .QtUnidade = 0
                    If DbRead("Vl_Unitario") IsNot DBNull.Value Then .VlUnitario = DbRead("Vl_Unitario") Else .VlUnitario = 0
                    If DbRead("Vl_Total") IsNot DBNull.Value Then .VlTotal = DbRead("Vl_Total") Else .VlTotal = 0
                    If DbRead("Nm_Cliente") IsNot DBNull.Value Then .NmCliente = DbRead("Nm_Cliente") Else .NmCliente = String.Empty
                    If DbRead("Nm_Produto") IsNot DBNull.Value Then .NmProduto = DbRead("Nm_Produto") Else .NmProduto = String.Empty
                    If DbRead("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = DbRead("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If DbRead IsNot Nothing Then DbRead.Close()
        End Try

        _obter = objGenerico
    End Function
    ''' <summary>
    ''' Writes only the items whose FoiAtualizado returns True. All writes run in one RequiresNew
    ''' scope, so if the second of three items throws, Complete is never reached and the scope ends
    ''' without committing any of the writes made inside it.
    ''' </summary>
    Public Sub Salvar(ByRef ItemEmpenhoBO As List(Of ItemEmpenhoBO))
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            ' Closing here and reopening inside the Using block makes the connection open while
            ' the new TransactionScope is ambient. That is what enlists it in the transaction
            ' under System.Transactions.
            Me.BDados.FecharConexao()
            Using txEmp01 As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each iObjeto As ItemEmpenhoBO In ItemEmpenhoBO
                    If iObjeto.FoiAtualizado() Then
                        ' Rebinds each item to this instance's connection before saving, because
                        ' an item may still carry the BancoDeDados it was created with.
                        iObjeto.DefinirBDados(Me.BDados)
                        iObjeto._salvar()
                    End If
                Next

                ' Complete only marks the scope for commit. The commit itself happens when End
                ' Using disposes the scope, and an exception before this line leaves it
                ' uncommitted.
                txEmp01.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the list overload, this calls _salvar without checking FoiAtualizado, so the item is
    ''' written even if nothing changed.
    ''' </summary>
    Public Sub Salvar(ByRef ItemEmpenhoBO As ItemEmpenhoBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")

            Me.BDados.FecharConexao()
            Using txEmp02 As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ItemEmpenhoBO.DefinirBDados(Me.BDados)
                ItemEmpenhoBO._salvar()

                txEmp02.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the connection only for the permission check. The returned BO is bound to BDados, but
    ''' the connection is closed again before the caller receives it.
    ''' </summary>
    Public Function Novo() As ItemEmpenhoBO
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            Novo = New ItemEmpenhoBO(Me.BDados)
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Runs outside any TransactionScope and returns the Integer result of ItemEmpenhoBO._incluir
    ''' unchanged.
    ''' </summary>
    Public Function Incluir(ByRef ItemEmpenho As ItemEmpenhoBO) As Integer
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ItemEmpenho.DefinirBDados(Me.BDados)
            Incluir = ItemEmpenho._incluir

        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Calls _alterar directly on the open connection, with no TransactionScope, whereas Salvar
    ''' wraps _salvar in one.
    ''' </summary>
    Public Sub Alterar(ByRef ItemEmpenho As ItemEmpenhoBO)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ItemEmpenho.DefinirBDados(Me.BDados)
            ItemEmpenho._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside a single RequiresNew
    ''' scope. A failure on any item prevents Complete, so none of the deletions made in that scope
    ''' are committed.
    ''' </summary>
    Public Sub Excluir(ByRef ItemEmpenhoBO As List(Of ItemEmpenhoBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using txEmp03 As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                For Each iObjeto As ItemEmpenhoBO In ItemEmpenhoBO
                    iObjeto.DefinirBDados(Me.BDados)
                    iObjeto._excluir()
                Next

                txEmp03.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-item form of the list overload: same permission check, the same close and reopen
    ''' inside its own RequiresNew scope, and an unconditional _excluir.
    ''' </summary>
    Public Sub Excluir(ByRef ItemEmpenhoBO As ItemEmpenhoBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            Me.BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            Me.BDados.FecharConexao()
            Using txEmp04 As New System.Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                Me.BDados.AbrirConexao()

                ItemEmpenhoBO.DefinirBDados(Me.BDados)
                ItemEmpenhoBO._excluir()

                txEmp04.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            Me.BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the user through Contexto on every call, using the current BDados. Each of the five
    ''' listed keys, including the literal "Impremir", sets the result to True. Any other string
    ''' throws ErroGenericoException with the key in the message, so callers must pass one of these
    ''' exact literals.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim objUsuario As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO, Me.BDados)

        Select Case dsMetodo
            Case "Consultar"
                _acessoPermitido = True
            Case "Incluir"
                _acessoPermitido = True
            Case "Alterar"
                _acessoPermitido = True
            Case "Excluir"
                _acessoPermitido = True
            Case "Impremir"
                _acessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
    End Function

#End Region
End Class
