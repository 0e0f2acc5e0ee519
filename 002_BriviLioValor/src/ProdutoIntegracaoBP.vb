' Business-process layer for product-integration records, sitting between callers and the data
' layer. Each public method opens the connection held in the shared BancoDeDados, checks the
' operation with _acessoPermitido and closes the connection in its Finally block. Reads go through
' a DAL built by FabricaDeDados and are mapped into ProdutoIntegracaoBO objects, while writes are
' delegated to the BO objects after they are bound to this instance's BancoDeDados. The Friend
' _consultar and _obter skip opening and closing, so their callers must already hold an open
' connection. Batch save and delete run inside a new TransactionScope so the whole list commits or
' rolls back together.
Imports System.Transactions
Imports System.Data.Common

Public Class ProdutoIntegracaoBP
    ''' <summary>
    ''' Database wrapper shared with every BO this class creates or saves, so they all work on the
    ''' same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User context handed to Contexto._obterUsuario during every permission check.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO
    Public Sub New()
        ' The parameterless constructor always throws, which forces callers to name a system
        ' module.
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe ProdutoIntegracaoBP sem informar o módulo do Sistema")
    End Sub
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' Each listed module builds a BancoDeDados for that same module; a module value not listed
        ' here leaves _BDados unset.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.Valor
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Valor)
            Case Comum.Enumerador.ModuloSistema.ValeFrete
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValeFrete)
            Case Comum.Enumerador.ModuloSistema.AtendimentoGravacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AtendimentoGravacao)
            Case Comum.Enumerador.ModuloSistema.AtendimentoConsulta
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.AtendimentoConsulta)
            Case Comum.Enumerador.ModuloSistema.Sincronizador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Sincronizador)
            Case Comum.Enumerador.ModuloSistema.ControleArquivo
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ControleArquivo)
            Case Comum.Enumerador.ModuloSistema.Importador
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Importador)
            Case Comum.Enumerador.ModuloSistema.Gerenciador_de_Arquivos
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Gerenciador_de_Arquivos)
            Case Comum.Enumerador.ModuloSistema.SacDesktop
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.SacDesktop)
            Case Comum.Enumerador.ModuloSistema.Roteirizacao
                Me._BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.Roteirizacao)
        End Select
        Me._usuarioVO = UsuarioVO
    End Sub
    ''' <summary>
    ''' Reuses a BancoDeDados that already exists, so code in the same assembly can run this class
    ''' on a connection it already opened and use the Friend _consultar and _obter.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        Me._BDados = BDados
        Me._usuarioVO = UsuarioVO
    End Sub
    Public ReadOnly Property BDados As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property
    Public ReadOnly Property usuarioVO As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property
    Public Function Consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,   Optional ByVal CdProduto As Integer = 0) As List(Of ProdutoIntegracaoBO)
        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL()
        Dim oDr As DbDataReader = Nothing
        Dim listRetorno As New List(Of ProdutoIntegracaoBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido passes
            ' BDados to Contexto._obterUsuario.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' Both filters are passed to the DAL unchanged, including the default 0, and the DAL
            ' decides what the query returns.
            oDr = dao._consultar(BDados, CdPessoaUsuaria, CdProduto)
            While oDr.Read
                ' Each row becomes a new BO bound to the same BancoDeDados, so it can later save
                ' or delete itself through this connection.
                Dim oProdutoIntegracaoBONovo As New ProdutoIntegracaoBO(BDados)
                With oProdutoIntegracaoBONovo
                    ' Every column is mapped with a DBNull fallback (0 for the codes and checksum,
                    ' False for the sync flag), so a null in the database never reaches the BO
                    ' properties.
                    If Not oDr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not oDr("Cd_Produto") Is DBNull.Value Then .CdProduto = oDr("Cd_Produto") Else .CdProduto = 0
                    If Not oDr("Cd_ProdutoIntegracao") Is DBNull.Value Then .CdProdutoIntegracao = oDr("Cd_ProdutoIntegracao") Else .CdProdutoIntegracao = 0
                    If Not oDr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not oDr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
                listRetorno.Add(oProdutoIntegracaoBONovo)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' The connection is closed on every exit path, including when the permission check
            ' throws, and the reader is closed after it.
            BDados.FecharConexao()
            If oDr IsNot Nothing Then
                oDr.Close()
            End If
        End Try
        Return listRetorno
    End Function

    Public Function Obter(ByRef CdPessoaUsuaria As Integer,   ByRef CdProduto As Integer) As ProdutoIntegracaoBO
        ' The call is rejected only when both keys are 0. For example, (0, 5) and (7, 0) go on to
        ' the DAL, while (0, 0) throws before any connection is opened.
        If CdPessoaUsuaria = 0 And CdProduto = 0 Then
            throw New exception("Erro na consulta da ProdutoIntegracao, não foi informado o código para pesquisa")
        End If
        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL()
        Dim oDr As DbDataReader
        Dim ProdutoIntegracaoBONovo As ProdutoIntegracaoBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDr = dao._obter(BDados, CdPessoaUsuaria, CdProduto)
            ' Only the first row is read. If there is no row, the method returns Nothing instead
            ' of throwing, so callers must test the result.
            If oDr.Read Then
                ProdutoIntegracaoBONovo = New ProdutoIntegracaoBO(BDados)
                With ProdutoIntegracaoBONovo
                    If Not oDr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not oDr("Cd_Produto") Is DBNull.Value Then .CdProduto = oDr("Cd_Produto") Else .CdProduto = 0
                    If Not oDr("Cd_ProdutoIntegracao") Is DBNull.Value Then .CdProdutoIntegracao = oDr("Cd_ProdutoIntegracao") Else .CdProdutoIntegracao = 0
                    If Not oDr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not oDr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If oDr IsNot Nothing Then
                oDr.Close()
            End If
        End Try
        Return ProdutoIntegracaoBONovo
    End Function

    ''' <summary>
    ''' Same mapping as Consultar, but it neither opens nor closes the connection. It depends on a
    ''' caller that shares this BancoDeDados, for example through the Friend constructor, and that
    ''' opens the connection first.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdPessoaUsuaria As Integer = 0,   Optional ByVal CdProduto As Integer = 0) As List(Of ProdutoIntegracaoBO)
        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL()
        Dim oDr As DbDataReader = Nothing
        Dim listRetorno As New List(Of ProdutoIntegracaoBO)
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDr = dao._consultar(BDados, CdPessoaUsuaria, CdProduto)
            While oDr.Read
                Dim oProdutoIntegracaoBONovo As New ProdutoIntegracaoBO(BDados)
                With oProdutoIntegracaoBONovo
                    If Not oDr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not oDr("Cd_Produto") Is DBNull.Value Then .CdProduto = oDr("Cd_Produto") Else .CdProduto = 0
                    If Not oDr("Cd_ProdutoIntegracao") Is DBNull.Value Then .CdProdutoIntegracao = oDr("Cd_ProdutoIntegracao") Else .CdProdutoIntegracao = 0
                    If Not oDr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not oDr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
                listRetorno.Add(oProdutoIntegracaoBONovo)
            End While
        Catch ex As System.Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays under the control of the
            ' caller.
            If oDr IsNot Nothing Then
                oDr.Close()
            End If
        End Try
        Return listRetorno
    End Function

    ''' <summary>
    ''' Connection-neutral twin of Obter. It applies the same both-zero rule and returns Nothing
    ''' when no row is found, but leaves the connection as the caller had it.
    ''' </summary>
    Friend Function _obter(ByRef CdPessoaUsuaria As Integer,   ByRef CdProduto As Integer) As ProdutoIntegracaoBO
        If CdPessoaUsuaria = 0 And CdProduto = 0 Then
            throw New exception("Erro na consulta da ProdutoIntegracao, não foi informado o código para pesquisa")
        End If
        Dim dao As IProdutoIntegracaoDAL = FabricaDeDados.FabricarProdutoIntegracaoDAL()
        Dim oDr As DbDataReader
        Dim ProdutoIntegracaoBONovo As ProdutoIntegracaoBO = Nothing
        Try
            If Not Me._acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            oDr = dao._obter(BDados, CdPessoaUsuaria, CdProduto)
            If oDr.Read Then
                ProdutoIntegracaoBONovo = New ProdutoIntegracaoBO(BDados)
                With ProdutoIntegracaoBONovo
                    If Not oDr("Cd_PessoaUsuaria") Is DBNull.Value Then .CdPessoaUsuaria = oDr("Cd_PessoaUsuaria") Else .CdPessoaUsuaria = 0
                    If Not oDr("Cd_Produto") Is DBNull.Value Then .CdProduto = oDr("Cd_Produto") Else .CdProduto = 0
                    If Not oDr("Cd_ProdutoIntegracao") Is DBNull.Value Then .CdProdutoIntegracao = oDr("Cd_ProdutoIntegracao") Else .CdProdutoIntegracao = 0
                    If Not oDr("Ic_Sincronizado") Is DBNull.Value Then .IcSincronizado = oDr("Ic_Sincronizado") Else .IcSincronizado = False
                    If Not oDr("No_CheckSum") Is DBNull.Value Then .NoCheckSum = oDr("No_CheckSum") Else .NoCheckSum = 0
                End With
            End If
        Catch ex As System.Exception
            Throw ex
        Finally
            If oDr IsNot Nothing Then
                oDr.Close()
            End If
        End Try
        Return ProdutoIntegracaoBONovo
    End Function

    Public Sub Salvar(ByRef ProdutoIntegracaoBO As List(Of ProdutoIntegracaoBO))
        Try
            ' The permission check runs on a short-lived connection that is closed before the
            ' scope starts. The connection is then reopened inside the scope so that the work
            ' happens within the new transaction.
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            ' RequiresNew starts a fresh transaction even when the caller is already inside one,
            ' so this batch commits or rolls back on its own.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each iProdutoIntegracaoBO As ProdutoIntegracaoBO In ProdutoIntegracaoBO
                    ' Only items that report FoiAtualizado are written, so unchanged items in the
                    ' list cost no database work.
                    If iProdutoIntegracaoBO.FoiAtualizado Then
                        iProdutoIntegracaoBO.DefinirBDados(Me.BDados)
                        iProdutoIntegracaoBO._salvar()
                    End If
                Next
                ' If any _salvar throws, Complete is never reached and disposing the scope rolls
                ' back every item saved so far in this call.
                TS.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one saves the item without checking FoiAtualizado.
    ''' </summary>
    Public Sub Salvar(ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ' The BO is rebound to this instance's BancoDeDados first, so it writes through
                ' the connection opened inside the scope and not through one it was created with.
                ProdutoIntegracaoBO.DefinirBDados(BDados)
                ProdutoIntegracaoBO._salvar()
                TS.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Requires the "Alterar" permission and returns an empty BO bound to this BancoDeDados;
    ''' nothing is written to the database here.
    ''' </summary>
    Public Function Novo() As ProdutoIntegracaoBO
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New ProdutoIntegracaoBO(BDados)
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Integer the BO's _incluir produces. No TransactionScope is created, so the
    ''' insert runs in any transaction the caller already has.
    ''' </summary>
    Public Function Incluir(ByRef ProdutoIntegracao As ProdutoIntegracaoBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ProdutoIntegracao.DefinirBDados(BDados)
            Return ProdutoIntegracao._incluir()
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function

    ''' <summary>
    ''' Updates one BO on the connection opened here, without a TransactionScope of its own.
    ''' </summary>
    Public Sub Alterar(ByRef ProdutoIntegracao As ProdutoIntegracaoBO)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ProdutoIntegracao.DefinirBDados(BDados)
            ProdutoIntegracao._alterar()
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction, so
    ''' a failure on any item undoes the deletions made earlier in the same call.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoIntegracaoBO As List(Of ProdutoIntegracaoBO),Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            ' As in Salvar, the connection used for the permission check is closed first and
            ' reopened inside the scope for the deletions.
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each iProdutoIntegracaoBO As ProdutoIntegracaoBO In ProdutoIntegracaoBO
                    iProdutoIntegracaoBO.DefinirBDados(Me.BDados)
                    iProdutoIntegracaoBO._excluir()
                Next
                TS.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Single-item delete, run in its own RequiresNew transaction with the same close-and-reopen
    ''' sequence as the list overload.
    ''' </summary>
    Public Sub Excluir(ByRef ProdutoIntegracaoBO As ProdutoIntegracaoBO,Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not Me._acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using TS As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                ProdutoIntegracaoBO.DefinirBDados(Me.BDados)
                ProdutoIntegracaoBO._excluir()
                TS.Complete()
            End Using
        Catch ex As System.Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Maps an operation name to a permission. Each known name ("Consultar", "Incluir", "Alterar",
    ''' "Excluir", "Imprimir") returns True. Any other name throws instead of returning False, so a
    ''' misspelled name such as "Listar" stops the caller with an exception.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _retorno As Boolean = False
        ' Looks up the user through Contexto using the current BancoDeDados, which is why every
        ' public caller opens the connection before this check.
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(Me.usuarioVO,Me.BDados)
        Select Case dsMetodo
            '#INICIO_CUSTOM Controles de acesso
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Imprimir"
                _retorno = True
            Case Else
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
            '#FINAL_CUSTOM Controles de acesso
        End Select
        Return _retorno
    End Function
End Class
'#INICIO_CUSTOM Delegates
Partial Public Class ProdutoIntegracaoBP
      ''' <summary>
      ''' Declared in a second part of the same partial class; handlers receive a text describing
      ''' progress.
      ''' </summary>
      Public Event AndamentoProdutoIntegracao(DsAndamento As String)
End Class
'#FINAL_CUSTOM Delegates
