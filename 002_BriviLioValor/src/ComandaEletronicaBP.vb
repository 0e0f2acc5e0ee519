' Business-layer gateway for ComandaEletronica records. It reads rows through an
' IComandaEletronicaDAL from FabricaDeDados, maps each row into a ComandaEletronicaBO, and hands
' writes to the BO's own _salvar, _incluir, _alterar and _excluir. Every public operation follows
' the same order: open the shared BancoDeDados connection, run _acessoPermitido for the operation
' name, do the work, and close the connection in Finally. Both Salvar overloads and both Excluir
' overloads close the connection after the permission check and reopen it inside a new
' TransactionScope, so each call commits or rolls back as one unit. The Friend _consultar and
' _obter variants neither open nor close the connection, so they rely on a caller that already
' holds BDados open.
Imports BriviLio.Valor.Comum
Imports System.Transactions

Public Class ComandaEletronicaBP
    ''' <summary>
    ''' Connection wrapper shared by this class and by every BO it creates or binds through
    ''' DefinirBDados, so all of them work on the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' Identifies the caller and is passed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As UsuarioVO
    Public Event AndamentoComandaEletronica(DsAndamento As String)

    ''' <summary>
    ''' The parameterless constructor always throws, so an instance can only be built from a module
    ''' value or from an existing BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ComandaEletronicaBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the given module. For a module value not listed in the Select,
    ''' _BDados stays Nothing.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Enumerador.ModuloSistema, ByRef UsuarioVO As UsuarioVO)
        Select Case NoModuloSistema
            Case Enumerador.ModuloSistema.Fiscal
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Fiscal, "")
            Case Enumerador.ModuloSistema.Gerencia
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Gerencia, "")
            Case Enumerador.ModuloSistema.Portaria
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Portaria, "")
            Case Enumerador.ModuloSistema.Clientes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Clientes, "")
            Case Enumerador.ModuloSistema.GerencialTI
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.GerencialTI, "")
            Case Enumerador.ModuloSistema.Hermes
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Hermes, "")
            Case Enumerador.ModuloSistema.Zeus
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Zeus, "")
            Case Enumerador.ModuloSistema.Geb
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Geb, "")
            Case Enumerador.ModuloSistema.Vendas
                _BDados = New BancoDeDados(Enumerador.ModuloSistema.Vendas, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses a BancoDeDados that another object already holds, so both share one connection. This
    ''' lets Friend callers pair _consultar or _obter with a connection they opened themselves.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As UsuarioVO)
        _BDados = BDados

        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' BDados
    ''' </summary>
    ''' <returns>BancoDeDados</returns>
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO As UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

    ''' <summary>
    ''' Both filters default to 0 and reach the DAL unchanged, so the DAL decides what 0 means. When
    ''' no row matches, the result is an empty list, not Nothing.
    ''' </summary>
    Public Function Consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoComandaEletronica As Integer = 0) As List(Of ComandaEletronicaBO)
        Dim oDAL As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL
        Dim drLeitor As Common.DbDataReader = Nothing
        Dim oListaDeRetorno As New List(Of ComandaEletronicaBO)
        Try
            ' The permission check receives BDados, so the connection is opened before it runs.
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drLeitor = oDAL._consultar(BDados, CdPessoaUsuaria, NoComandaEletronica)
            Do While drLeitor.Read

                Dim ComandaEletronicaBO As New ComandaEletronicaBO(Me.BDados)
                With ComandaEletronicaBO
                    ' A DBNull column is set explicitly to Nothing rather than skipped, so each of
                    ' the four properties is assigned on every row.
                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drLeitor("No_ComandaEletronica") IsNot DBNull.Value Then .NoComandaEletronica = CType(drLeitor("No_ComandaEletronica"), Integer) Else .NoComandaEletronica = Nothing
                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With

                oListaDeRetorno.Add(ComandaEletronicaBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Finally runs on both success and error, closing the connection and then the reader.
            BDados.FecharConexao()
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        Return oListaDeRetorno

    End Function

    ''' <summary>
    ''' Obter
    ''' </summary>
    ''' <param name="CdPessoaUsuaria"></param>
    ''' <param name="NoComandaEletronica"></param>
    ''' <returns></returns>
    Public Function Obter(ByRef CdPessoaUsuaria As Integer,
                          ByRef NoComandaEletronica As Integer
                          ) As ComandaEletronicaBO

        ' Comparing an Integer with Nothing compares it with 0, so the call is rejected only when
        ' both keys are 0. With CdPessoaUsuaria 5 and NoComandaEletronica 0, it proceeds.
        If CdPessoaUsuaria = Nothing And NoComandaEletronica = Nothing Then Throw New Exception("Erro na consulta da ComandaEletronica, não foi informado o código para pesquisa")

        Dim oDAL As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
        Dim drLeitor As Common.DbDataReader = Nothing
        Dim ComandaEletronica As ComandaEletronicaBO = Nothing
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drLeitor = oDAL._obter(BDados, CdPessoaUsuaria, NoComandaEletronica)
            ' Only the first row is read. If there is no row, the method returns Nothing instead
            ' of throwing.
            If drLeitor.Read Then

                ComandaEletronica = New ComandaEletronicaBO(Me.BDados)
                With ComandaEletronica
                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drLeitor("No_ComandaEletronica") IsNot DBNull.Value Then .NoComandaEletronica = CType(drLeitor("No_ComandaEletronica"), Integer) Else .NoComandaEletronica = Nothing
                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try

        Return ComandaEletronica

    End Function

    ''' <summary>
    ''' Uses the same mapping as Consultar but never opens or closes the connection. The caller must
    ''' already have BDados open, and the connection stays open afterwards.
    ''' </summary>
    Friend Function _consultar(Optional CdPessoaUsuaria As Integer = 0, Optional NoComandaEletronica As Integer = 0) As List(Of ComandaEletronicaBO)

        Dim oDAL As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL
        Dim drLeitor As Common.DbDataReader = Nothing
        Dim oListaDeRetorno As New List(Of ComandaEletronicaBO)
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drLeitor = oDAL._consultar(BDados, CdPessoaUsuaria, NoComandaEletronica)
            Do While drLeitor.Read

                Dim ComandaEletronicaBO As New ComandaEletronicaBO(Me.BDados)
                With ComandaEletronicaBO
                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drLeitor("No_ComandaEletronica") IsNot DBNull.Value Then .NoComandaEletronica = CType(drLeitor("No_ComandaEletronica"), Integer) Else .NoComandaEletronica = Nothing
                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With

                oListaDeRetorno.Add(ComandaEletronicaBO)
            Loop

        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here, which leaves the caller's connection as it was.
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try
        Return oListaDeRetorno

    End Function

    ''' <summary>
    ''' Connection-free counterpart of Obter. It keeps the same zero-key rejection and reads only
    ''' the first row.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,
                           ByRef NoComandaEletronica As Integer
                          ) As ComandaEletronicaBO

        If CdPessoaUsuaria = Nothing And NoComandaEletronica = Nothing Then Throw New Exception("Erro na consulta da ComandaEletronica, não foi informado o código para pesquisa")

        Dim oDAL As IComandaEletronicaDAL = FabricaDeDados.FabricarComandaEletronicaDAL()
        Dim drLeitor As Common.DbDataReader = Nothing
        Dim ComandaEletronica As ComandaEletronicaBO = Nothing
        Try

            If Not _acessoPermitido("Consultar") Then Throw New ErroGenericoException("Usuário não tem permissão para consultar")

            drLeitor = oDAL._obter(BDados, CdPessoaUsuaria, NoComandaEletronica)
            If drLeitor.Read Then

                ComandaEletronica = New ComandaEletronicaBO(Me.BDados)
                With ComandaEletronica
                    If drLeitor("Cd_PessoaUsuaria") IsNot DBNull.Value Then .CdPessoaUsuaria = CType(drLeitor("Cd_PessoaUsuaria"), Integer) Else .CdPessoaUsuaria = Nothing
                    If drLeitor("Ic_Sincronizado") IsNot DBNull.Value Then .IcSincronizado = CType(drLeitor("Ic_Sincronizado"), Boolean) Else .IcSincronizado = Nothing
                    If drLeitor("No_ComandaEletronica") IsNot DBNull.Value Then .NoComandaEletronica = CType(drLeitor("No_ComandaEletronica"), Integer) Else .NoComandaEletronica = Nothing
                    If drLeitor("No_CheckSum") IsNot DBNull.Value Then .NoCheckSum = CType(drLeitor("No_CheckSum"), Integer) Else .NoCheckSum = Nothing
                End With

            End If

        Catch ex As Exception
            Throw ex
        Finally
            If drLeitor IsNot Nothing Then drLeitor.Close()
        End Try

        Return ComandaEletronica

    End Function

    ''' <summary>
    ''' Salvar
    ''' </summary>
    ''' <param name="ComandaEletronicaBO"></param>
    Public Sub Salvar(ByRef ComandaEletronicaBO As List(Of ComandaEletronicaBO))
        Try

            ' The permission check runs on its own short-lived connection, which is closed before
            ' the transaction starts.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            ' RequiresNew starts a fresh transaction even when the caller already has an ambient
            ' one, so this batch commits or rolls back on its own.
            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                ' The connection is reopened after the scope exists, so the saves below run under
                ' this transaction.
                BDados.AbrirConexao()

                For Each item In ComandaEletronicaBO
                    ' Only items flagged by FoiAtualizado are written. For a list of three items
                    ' with one flagged, _salvar runs once.
                    If item.FoiAtualizado Then
                        ' Each item is rebound to this class's BancoDeDados, so it writes on the
                        ' connection opened inside the scope.
                        item.DefinirBDados(BDados)
                        item._salvar()
                    End If
                Next

                ' Complete is reached only if no _salvar threw. Leaving the Using without it rolls
                ' back every write in the batch.
                oTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            ' Closes the connection whether or not the transaction committed, after the Using has
            ' already disposed the scope.
            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' The single-item overload saves the BO without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ComandaEletronicaBO As ComandaEletronicaBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()
                ComandaEletronicaBO.DefinirBDados(BDados)
                ComandaEletronicaBO._salvar()
                oTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Incluir permission and returns an unsaved BO bound to BDados. Finally closes the
    ''' connection before the caller receives the object.
    ''' </summary>
    Public Function Novo() As ComandaEletronicaBO
        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            Return New ComandaEletronicaBO(BDados)

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Runs _incluir directly on the open connection, with no TransactionScope, and returns its
    ''' Integer result.
    ''' </summary>
    Public Function Incluir(ByRef ComandaEletronica As ComandaEletronicaBO) As Integer

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Incluir") Then Throw New ErroGenericoException("Usuário não tem permissão para Incluir")

            ComandaEletronica.DefinirBDados(BDados)
            Return ComandaEletronica._incluir

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function

    ''' <summary>
    ''' Works like Incluir but calls _alterar, and it also runs outside any TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef ComandaEletronica As ComandaEletronicaBO)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then Throw New ErroGenericoException("Usuário não tem permissão para Alterar")

            ComandaEletronica.DefinirBDados(BDados)
            ComandaEletronica._alterar()

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try


    End Sub

    ''' <summary>
    ''' Unlike the batch Salvar, this deletes every item in the list, with no FoiAtualizado filter,
    ''' inside one new transaction.
    ''' </summary>
    Public Sub Excluir(ByRef ComandaEletronicaBO As List(Of ComandaEletronicaBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ' If any item throws, the loop stops before Complete, so deletions already made in
                ' this batch roll back.
                For Each item In ComandaEletronicaBO
                    item.DefinirBDados(BDados)
                    item._excluir()
                Next

                oTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()

        End Try

    End Sub

    ''' <summary>
    ''' Deletes one item in its own new transaction, using the same close, check and reopen order as
    ''' the batch overload.
    ''' </summary>
    Public Sub Excluir(ByRef ComandaEletronicaBO As ComandaEletronicaBO, Optional IcSincronizando As Boolean = False)

        Try

            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then Throw New ErroGenericoException("Usuário não tem permissão para excluir")

            BDados.FecharConexao()

            Using oTransacao As New TransactionScope(TransactionScopeOption.RequiresNew)

                BDados.AbrirConexao()

                ComandaEletronicaBO.DefinirBDados(BDados)
                ComandaEletronicaBO._excluir()

                oTransacao.Complete()

            End Using

        Catch ex As Exception
            Throw ex
        Finally

            BDados.FecharConexao()

        End Try
    End Sub

    ''' <summary>
    ''' Calls Contexto._obterUsuario first, then grants access for the five listed operation names.
    ''' Any other name throws instead of returning False, so a call with "Salvar" raises
    ''' ErroGenericoException.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim AcessoPermitido As Boolean = False

        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                AcessoPermitido = True
            Case "Incluir"
                AcessoPermitido = True
            Case "Alterar"
                AcessoPermitido = True
            Case "Excluir"
                AcessoPermitido = True
            Case "Imprimir"
                AcessoPermitido = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return AcessoPermitido
    End Function
End Class
