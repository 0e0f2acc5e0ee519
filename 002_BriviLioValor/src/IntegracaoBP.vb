' Business-layer gateway for integration records. Each public method opens the shared BancoDeDados
' connection, checks the requested operation with _acessoPermitido, then either hands off to the
' IIntegracaoDAL built by FabricaDeDados or to the IntegracaoBO's own _salvar, _incluir, _alterar
' or _excluir, and closes the connection in a Finally block. Reads turn DbDataReader rows into
' IntegracaoBO objects, replacing database nulls with empty strings, zero or DateTime.MinValue.
' The Friend _consultar and _obter do the same mapping without opening or closing the connection,
' so their callers must already hold an open BDados. Batch save and delete run inside a new
' TransactionScope, so the items commit together or not at all.
Imports System.Data.Common
Imports System.Transactions

Public Class IntegracaoBP
    ''' <summary>
    ''' Database handle fixed at construction and used by every method; it is also handed to every
    ''' IntegracaoBO created or passed in here, so those objects work through the same connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User given at construction; _acessoPermitido passes it to Contexto._obterUsuario together
    ''' with BDados.
    ''' </summary>
    Private _usuarioVO As Comum.UsuarioVO

#Region " Construtores "
    ''' <summary>
    ''' Always throws, so an instance can only be built with a module or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe IntegracaoBP sem informar o módulo do Sistema")
    End Sub
    
    ''' <summary>
    ''' Chooses the database from the module: each listed module is passed straight to BancoDeDados
    ''' together with an empty second argument.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema, ByRef UsuarioVO As Comum.UsuarioVO)
        ' There is no Case Else, so a module value not listed here leaves _BDados as Nothing, and
        ' any later call that goes through BDados fails with a null reference.
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.ValorAutenticador
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorAutenticador, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCTe, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorFISCAL
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorFISCAL, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorNFe, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMDFe, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorTMS
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorTMS, "")

            Case Comum.Enumerador.ModuloSistema.ValorWebDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebDFe, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorCadastro
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorCadastro, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorWebServices
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorWebServices, "")
            
            Case Comum.Enumerador.ModuloSistema.ValorBoleto
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorBoleto, "")
        End Select

        _usuarioVO = UsuarioVO
    End Sub

#End Region

    ''' <summary>
    ''' Reuses a BancoDeDados the caller already owns, so this instance shares its open or closed
    ''' state; the Friend _consultar and _obter rely on that connection already being open.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados, ByRef UsuarioVO As Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    Public ReadOnly Property BDados() As BancoDeDados
        Get
            BDados = _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            usuarioVO = _usuarioVO
        End Get
    End Property

#Region "Public Methods"
    
#Region " Eventos "
    Public Event AndamentoIntegracao(DsAndamento As String)
#End Region

#Region " Consultar "
    ''' <summary>
    ''' Returns one IntegracaoBO per row that the DAL gives back for IdIntegracao (0 when omitted).
    ''' If no row comes back, the result is an empty list, never Nothing.
    ''' </summary>
    Public Function Consultar(Optional IdIntegracao As Int32 = 0) As List(Of IntegracaoBO)
        Dim IntegracaoDAL As IIntegracaoDAL = FabricaDeDados.FabricarIntegracaoDAL()
        Dim rs As DbDataReader = Nothing
        Dim ListIntegracaoBO As New List(Of IntegracaoBO)

        Try
            BDados.AbrirConexao()

            ' The check runs after the connection is opened because _acessoPermitido passes BDados
            ' to Contexto._obterUsuario.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rs = IntegracaoDAL._consultar(BDados, IdIntegracao)

            While rs.Read
                ' Each object keeps a reference to BDados, so later calls on it go through this
                ' instance's connection.
                Dim IntegracaoBO As New IntegracaoBO(BDados)
                With IntegracaoBO
                    ' Null columns become neutral values: an empty string here, zero for the
                    ' numeric columns below, and DateTime.MinValue for the time. Callers therefore
                    ' never see DBNull and should compare against these defaults instead of
                    ' Nothing.
                    If rs("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = CType(rs("Ds_Chave"), String)
                    End If
                    If rs("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = String.Empty
                    Else
                        .DsEvento = CType(rs("Ds_Evento"), String)
                    End If
                    ' A null Hr_Sincronizacao is stored as DateTime.MinValue, so a test for "no
                    ' time" must compare against DateTime.MinValue.
                    If rs("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = DateTime.MinValue
                    Else
                        .HrSincronizacao = CType(rs("Hr_Sincronizacao"), Date)
                    End If
                    If rs("Id_Integracao") Is DBNull.Value Then
                        .IdIntegracao = 0
                    Else
                        .IdIntegracao = CType(rs("Id_Integracao"), Int32)
                    End If
                    If rs("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = CType(rs("Nm_Tabela"), String)
                    End If
                    If rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(rs("No_CheckSum"), Int32)
                    End If
                End With

                ListIntegracaoBO.Add(IntegracaoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' The connection is closed first and the reader afterwards. Both run whether the loop
            ' finished or threw, so a failure part-way still releases both.
            BDados.FecharConexao()
            If rs IsNot Nothing Then
                rs.Close()
            End If

        End Try
        Return ListIntegracaoBO
    End Function
#End Region

#Region " Obter "
    ''' <summary>
    ''' Returns the single integration whose id matches, or Nothing when the DAL returns no row.
    ''' </summary>
    Public Function Obter(ByRef IdIntegracao As Int32) As IntegracaoBO
        ' An id of zero is rejected before any connection is opened, so this call never reaches
        ' the DAL with 0. Consultar accepts 0.
        If IdIntegracao = 0 Then
            Throw New Exception("Erro na consulta da Integracao, não foi informado o código para pesquisa")
        End If

        Dim IntegracaoDAL As IIntegracaoDAL = FabricaDeDados.FabricarIntegracaoDAL()
        Dim rs As DbDataReader
        Dim IntegracaoBO As IntegracaoBO = Nothing

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rs = IntegracaoDAL._obter(BDados, IdIntegracao)

            ' Only the first row is read. If the reader is empty, IntegracaoBO stays Nothing and
            ' that is what the method returns.
            If rs.Read Then
                IntegracaoBO = New IntegracaoBO(BDados)
                With IntegracaoBO
                    If rs("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = CType(rs("Ds_Chave"), String)
                    End If
                    If rs("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = String.Empty
                    Else
                        .DsEvento = CType(rs("Ds_Evento"), String)
                    End If
                    If rs("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = DateTime.MinValue
                    Else
                        .HrSincronizacao = CType(rs("Hr_Sincronizacao"), Date)
                    End If
                    If rs("Id_Integracao") Is DBNull.Value Then
                        .IdIntegracao = 0
                    Else
                        .IdIntegracao = CType(rs("Id_Integracao"), Int32)
                    End If
                    If rs("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = CType(rs("Nm_Tabela"), String)
                    End If
                    If rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(rs("No_CheckSum"), Int32)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If rs IsNot Nothing Then
                rs.Close()
            End If

        End Try
        Return IntegracaoBO
    End Function
#End Region

#Region " Consultar e Obter internos "
    ''' <summary>
    ''' Same mapping as Consultar, but without AbrirConexao or FecharConexao. It is for callers
    ''' inside the assembly that already opened BDados, so several calls can share one open
    ''' connection or transaction.
    ''' </summary>
    Friend Function _consultar(Optional IdIntegracao As Int32 = 0) As List(Of IntegracaoBO)
        Dim IntegracaoDAL As IIntegracaoDAL = FabricaDeDados.FabricarIntegracaoDAL()
        Dim rs As DbDataReader = Nothing
        Dim ListIntegracaoBO As New List(Of IntegracaoBO)

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            ' The DAL is called on BDados as it stands, so it relies on the caller having opened
            ' it.
            rs = IntegracaoDAL._consultar(BDados, IdIntegracao)

            While rs.Read
                Dim IntegracaoBO As New IntegracaoBO(BDados)
                With IntegracaoBO
                    If rs("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = CType(rs("Ds_Chave"), String)
                    End If
                    If rs("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = String.Empty
                    Else
                        .DsEvento = CType(rs("Ds_Evento"), String)
                    End If
                    If rs("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = DateTime.MinValue
                    Else
                        .HrSincronizacao = CType(rs("Hr_Sincronizacao"), Date)
                    End If
                    If rs("Id_Integracao") Is DBNull.Value Then
                        .IdIntegracao = 0
                    Else
                        .IdIntegracao = CType(rs("Id_Integracao"), Int32)
                    End If
                    If rs("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = CType(rs("Nm_Tabela"), String)
                    End If
                    If rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(rs("No_CheckSum"), Int32)
                    End If
                End With

                ListIntegracaoBO.Add(IntegracaoBO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays open for the caller to close.
            If rs IsNot Nothing Then
                rs.Close()
            End If

        End Try
        Return ListIntegracaoBO
    End Function

    ''' <summary>
    ''' Same as Obter but leaves the connection alone, so the caller must have opened BDados
    ''' beforehand and is responsible for closing it.
    ''' </summary>
    Friend Function _obter(ByRef IdIntegracao As Int32) As IntegracaoBO
        ' Zero is rejected before the permission check, exactly as in Obter.
        If IdIntegracao = 0 Then
            Throw New Exception("Erro na consulta da Integracao, não foi informado o código para pesquisa")
        End If

        Dim IntegracaoDAL As IIntegracaoDAL = FabricaDeDados.FabricarIntegracaoDAL()
        Dim rs As DbDataReader
        Dim IntegracaoBO As IntegracaoBO = Nothing

        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If

            rs = IntegracaoDAL._obter(BDados, IdIntegracao)

            If rs.Read Then
                IntegracaoBO = New IntegracaoBO(BDados)
                With IntegracaoBO
                    If rs("Ds_Chave") Is DBNull.Value Then
                        .DsChave = String.Empty
                    Else
                        .DsChave = CType(rs("Ds_Chave"), String)
                    End If
                    If rs("Ds_Evento") Is DBNull.Value Then
                        .DsEvento = String.Empty
                    Else
                        .DsEvento = CType(rs("Ds_Evento"), String)
                    End If
                    If rs("Hr_Sincronizacao") Is DBNull.Value Then
                        .HrSincronizacao = DateTime.MinValue
                    Else
                        .HrSincronizacao = CType(rs("Hr_Sincronizacao"), Date)
                    End If
                    If rs("Id_Integracao") Is DBNull.Value Then
                        .IdIntegracao = 0
                    Else
                        .IdIntegracao = CType(rs("Id_Integracao"), Int32)
                    End If
                    If rs("Nm_Tabela") Is DBNull.Value Then
                        .NmTabela = String.Empty
                    Else
                        .NmTabela = CType(rs("Nm_Tabela"), String)
                    End If
                    If rs("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = 0
                    Else
                        .NoCheckSum = CType(rs("No_CheckSum"), Int32)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If rs IsNot Nothing Then
                rs.Close()
            End If

        End Try
        Return IntegracaoBO
    End Function
#End Region

#Region " Salvar "
    ''' <summary>
    ''' Saves every item in the list that reports a change, all inside one transaction.
    ''' </summary>
    Public Sub Salvar(ByRef IntegracaoBO As List(Of IntegracaoBO))
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão, pois o metodo _salvar vai abrir uma transação e o SqlCE não suporta duas conexões na mesma classe
            BDados.FecharConexao()
            ' RequiresNew starts a separate transaction even if the caller is already inside one,
            ' so this commit or rollback does not depend on the caller's transaction.
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                ' The connection is opened inside the scope so that it enlists in the new
                ' transaction; an open made before the scope would not take part in it.
                BDados.AbrirConexao()
                For Each obj As IntegracaoBO In IntegracaoBO
                    ' Items whose FoiAtualizado is False are skipped. A list with no changed items
                    ' still opens and completes an empty transaction.
                    If Not obj.FoiAtualizado Then
                        Continue For
                    End If

                    ' Rebinding each item to this instance's BDados makes items loaded elsewhere
                    ' write through the connection enlisted in this transaction.
                    obj.DefinirBDados(BDados)
                    obj._salvar()
                Next
                ' Complete is reached only if every _salvar returned normally. An exception leaves
                ' the Using block without it, and disposing the scope rolls everything back.
                ' Example: with three changed items where the second throws, the first item's save
                ' is undone as well.
                scope.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the list overload, this one does not check FoiAtualizado; the item is always passed
    ''' to _salvar inside its own new transaction.
    ''' </summary>
    Public Sub Salvar(ByRef IntegracaoBO As IntegracaoBO)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If

            'Fecha a conexão, pois o metodo _salvar vai abrir uma transação e o SqlCE não suporta duas conexões na mesma classe
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                IntegracaoBO.DefinirBDados(BDados)
                IntegracaoBO._salvar()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Nova Integracao "
    ''' <summary>
    ''' Creating an object requires the "Alterar" permission. The connection is open only for that
    ''' check and is closed by the time the caller receives the new IntegracaoBO bound to BDados.
    ''' </summary>
    Public Function Novo() As IntegracaoBO

        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            ' Finally still runs after this Return is evaluated, so the connection is closed
            ' before control goes back to the caller.
            Return New IntegracaoBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try

    End Function
#End Region

#Region " Incluir "
    ''' <summary>
    ''' Returns whatever Int32 _incluir produces. This path uses no TransactionScope, so the insert
    ''' runs on the plain open connection.
    ''' </summary>
    Public Function Incluir(ByRef Integracao As IntegracaoBO) As Int32
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            ' Binding the object to BDados first makes _incluir use the connection opened just
            ' above.
            Integracao.DefinirBDados(BDados)
            Return Integracao._incluir()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
#End Region

#Region " Alterar "
    ''' <summary>
    ''' Updates one object on the plain connection, with no TransactionScope, after the "Alterar"
    ''' check.
    ''' </summary>
    Public Sub Alterar(ByRef Integracao As IntegracaoBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Integracao.DefinirBDados(BDados)
            Integracao._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#Region " Excluir "
    ''' <summary>
    ''' Deletes every item in the list, with no FoiAtualizado filter, inside one new transaction; if
    ''' any _excluir throws, the deletes already made in the loop are rolled back.
    ''' </summary>
    Public Sub Excluir(ByRef IntegracaoBO As List(Of IntegracaoBO), Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            ' This uses the same close-then-reopen sequence as Salvar, so the connection opened
            ' for the permission check is not the one enlisted in the transaction.
            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each obj As IntegracaoBO In IntegracaoBO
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
    ''' Single-item version of the batch delete. It runs in its own RequiresNew transaction, so it
    ''' commits independently of any transaction the caller holds.
    ''' </summary>
    Public Sub Excluir(ByRef IntegracaoBO As IntegracaoBO, Optional IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()

            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If

            BDados.FecharConexao()
            Using scope As New TransactionScope(TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                IntegracaoBO.DefinirBDados(BDados)
                IntegracaoBO._excluir()
                scope.Complete()
            End Using

        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region

#End Region

#Region " Metodos Privates "
    ''' <summary>
    ''' Returns True for the five operation names listed, so each caller's "If Not" test passes and
    ''' the operation goes ahead. Any other name throws ErroGenericoException, with the name and a
    ''' support hint in the message. Example: "Alterar" returns True, while "Salvar" would throw.
    ''' The callers in this class pass only "Consultar", "Incluir", "Alterar" and "Excluir".
    ''' </summary>
    Private Function _acessoPermitido(dsMetodo As String) As Boolean
        Dim acessoNegado As Boolean = False
        Dim usuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, BDados)
        Select Case dsMetodo
            Case "Consultar"
                acessoNegado = True
            Case "Incluir"
                acessoNegado = True
            Case "Alterar"
                acessoNegado = True
            Case "Excluir"
                acessoNegado = True
            Case "Imprimir"
                acessoNegado = True
            ' Case matching is exact and case-sensitive, so a name such as "consultar" falls here
            ' and throws.
            Case Else
                Throw New ErroGenericoException(
                    String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select

        Return acessoNegado
    End Function

#End Region

End Class
