''' <summary>
''' Manages loyalty card records (CartaoFidelidadeBO) on behalf of a user, over a BancoDeDados
''' chosen by system module or handed in by another class. Each public method opens the connection,
''' calls _acessoPermitido with an operation name, then either reads rows through the
''' ICartaoFidelidadeDAL made by FabricaDeDados or binds records to BDados and calls their own
''' _salvar, _incluir, _alterar or _excluir, closing the connection in Finally. Saves and deletes
''' run inside a new TransactionScope, and the connection is reopened inside it. The Friend
''' _consultar and _obter never open or close the connection, so a caller that already holds BDados
''' open can use them.
''' </summary>
Public Class CartaoFidelidadeBP

    Public Event AndamentoCartaoFidelidade(ByVal DsAndamento As String)
    ''' <summary>
    ''' Database wrapper used by every method. Each record this class builds or saves is bound to
    ''' it, through its constructor or DefinirBDados, so all of them share one connection.
    ''' </summary>
    Private _BDados As BancoDeDados
    ''' <summary>
    ''' User identity handed to Contexto._obterUsuario on every permission check.
    ''' </summary>
    Private _usuarioVO As BriviLio.Valor.Comum.UsuarioVO

    ''' <summary>
    ''' Always throws, so an instance can only be made with a module and user or with an existing
    ''' BancoDeDados.
    ''' </summary>
    Public Sub New()
        Throw New ContrutorBPSemModuloException("Chamada ao Construtor da Classe CartaoFidelidadeBP sem informar o módulo do Sistema")
    End Sub

    ''' <summary>
    ''' Builds a BancoDeDados for the same module that was passed in, always with an empty second
    ''' argument. The ByRef parameters are only read here.
    ''' </summary>
    Public Sub New(ByRef NoModuloSistema As Comum.Enumerador.ModuloSistema,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        Select Case NoModuloSistema
            Case Comum.Enumerador.ModuloSistema.CentralAtendimento
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.CentralAtendimento, "")
            Case Comum.Enumerador.ModuloSistema.ValorEstoque
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorEstoque, "")
            Case Comum.Enumerador.ModuloSistema.ValorExpress
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorExpress, "")
            Case Comum.Enumerador.ModuloSistema.ValorServerTrial
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorServerTrial, "")
            Case Comum.Enumerador.ModuloSistema.ValorServices
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorServices, "")
            Case Comum.Enumerador.ModuloSistema.ValorOnlineCTe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOnlineCTe, "")
            Case Comum.Enumerador.ModuloSistema.ValorOnlineNFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOnlineNFe, "")
            Case Comum.Enumerador.ModuloSistema.ValorOnlineMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorOnlineMDFe, "")
            Case Comum.Enumerador.ModuloSistema.ServidorDeBancoDeDadosValor
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ServidorDeBancoDeDadosValor, "")
            Case Comum.Enumerador.ModuloSistema.ValorMDFe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.ValorMDFe, "")
            Case Comum.Enumerador.ModuloSistema.VisualizadorDeDamdfe
                _BDados = New BancoDeDados(Comum.Enumerador.ModuloSistema.VisualizadorDeDamdfe, "")
        End Select
        ' Kept for _acessoPermitido, which resolves the user on every call.
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' Reuses the caller's BancoDeDados instead of creating one. This instance then shares its
    ''' connection state with the caller, which is what lets _consultar and _obter run on a
    ''' connection the caller already opened.
    ''' </summary>
    Friend Sub New(ByRef BDados As BancoDeDados,
                   ByRef UsuarioVO As BriviLio.Valor.Comum.UsuarioVO)
        _BDados = BDados
        _usuarioVO = UsuarioVO
    End Sub

    ''' <summary>
    ''' The same object is passed to every DAL call and to every record this class creates.
    ''' </summary>
    Public ReadOnly Property BDados() As BancoDeDados
        Get
            Return _BDados
        End Get
    End Property

    Public ReadOnly Property usuarioVO() As Comum.UsuarioVO
        Get
            Return _usuarioVO
        End Get
    End Property

#Region "Métodos SELECTS"
    ''' <summary>
    ''' Loads every row that the DAL returns for the given filters. Optional Integer parameters
    ''' defaulting to Nothing arrive as 0, so a call such as Consultar(CdClienteFidelidade:=5) sends
    ''' 0, 5 and "" to DAL._consultar. The DAL decides how zero and empty filters are treated.
    ''' </summary>
    Public Function Consultar(Optional ByVal CdCartaoFidelidade As Integer = Nothing,
                              Optional ByVal CdClienteFidelidade As Integer = Nothing,
                              Optional ByVal NmPortador As String = "") As List(Of CartaoFidelidadeBO)
        Dim DAL As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaDeCartaoFidelidadeBO As New List(Of CartaoFidelidadeBO)
        Try
            ' The connection is opened before the permission check because _acessoPermitido loads
            ' the user through BDados.
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            ' The reader is drained inside the Try, while the connection opened above is still
            ' open.
            Reader = DAL._consultar(BDados, CdCartaoFidelidade, CdClienteFidelidade, NmPortador)
            While Reader.Read
                ' Each row gets its own record bound to BDados, so later saves from that record go
                ' through the same database object.
                Dim BO As New CartaoFidelidadeBO(BDados)
                With BO
                    ' Every column is checked for DBNull and given a neutral default. A row with
                    ' Nm_Pessoa and No_CheckSum both NULL yields NmPessoa = String.Empty and
                    ' NoCheckSum = 0 instead of a cast error.
                    If Not Reader("Cd_CartaoFidelidade") Is DBNull.Value Then
                        .CdCartaoFidelidade = Reader("Cd_CartaoFidelidade")
                    Else
                        .CdCartaoFidelidade = 0
                    End If
                    If Not Reader("Cd_ClienteFidelidade") Is DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Portador") Is DBNull.Value Then
                        .NmPortador = Reader("Nm_Portador")
                    Else
                        .NmPortador = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = Reader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaDeCartaoFidelidadeBO.Add(BO)
            End While
        Catch ex As Exception
            ' Passes any failure (permission, DAL or cast) up to the caller. Finally still runs.
            Throw ex
        Finally
            ' Runs on success and on failure, so the connection and reader are released even when
            ' the permission check throws.
            BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try
        ' An empty list is returned when no row matches.
        Return ListaDeCartaoFidelidadeBO
    End Function
    ''' <summary>
    ''' Fetches one record by code. A code of 0 is rejected before any database access, so Obter(0)
    ''' throws without opening the connection.
    ''' </summary>
    Public Function Obter(ByRef CdCartaoFidelidade As Integer) As CartaoFidelidadeBO
        If CdCartaoFidelidade = 0 Then
            Throw New Exception("Erro na consulta da CartaoFidelidade, não foi informado o código para pesquisa")
        End If
        Dim DAL As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
        Dim Reader As Common.DbDataReader
        Dim CartaoFidelidadeBO As CartaoFidelidadeBO = Nothing
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = DAL._obter(BDados, CdCartaoFidelidade)
            ' Only the first row is read, even if the DAL returns more.
            If Reader.Read Then
                Dim BO As New CartaoFidelidadeBO(BDados)
                With BO
                    If Not Reader("Cd_CartaoFidelidade") Is DBNull.Value Then
                        .CdCartaoFidelidade = Reader("Cd_CartaoFidelidade")
                    Else
                        .CdCartaoFidelidade = 0
                    End If
                    If Not Reader("Cd_ClienteFidelidade") Is DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Portador") Is DBNull.Value Then
                        .NmPortador = Reader("Nm_Portador")
                    Else
                        .NmPortador = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = Reader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                CartaoFidelidadeBO = BO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try
        ' Nothing when the DAL returned no row, so callers must test for it.
        Return CartaoFidelidadeBO
    End Function
    ''' <summary>
    ''' Same filtering and column mapping as Consultar, but the connection is neither opened nor
    ''' closed. BDados must already be open, for example when another business class calls this
    ''' inside its own transaction.
    ''' </summary>
    Friend Function _consultar(Optional ByVal CdCartaoFidelidade As Integer = Nothing,
                               Optional ByVal CdClienteFidelidade As Integer = Nothing,
                               Optional ByVal NmPortador As String = "") As List(Of CartaoFidelidadeBO)
        Dim DAL As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
        Dim Reader As Common.DbDataReader = Nothing
        Dim ListaDeCartaoFidelidadeBO As New List(Of CartaoFidelidadeBO)
        Try
            ' The permission lookup runs on whatever connection state the caller left in BDados.
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = DAL._consultar(BDados, CdCartaoFidelidade, CdClienteFidelidade, NmPortador)
            While Reader.Read
                Dim BO As New CartaoFidelidadeBO(BDados)
                With BO
                    If Not Reader("Cd_CartaoFidelidade") Is DBNull.Value Then
                        .CdCartaoFidelidade = Reader("Cd_CartaoFidelidade")
                    Else
                        .CdCartaoFidelidade = 0
                    End If
                    If Not Reader("Cd_ClienteFidelidade") Is DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Portador") Is DBNull.Value Then
                        .NmPortador = Reader("Nm_Portador")
                    Else
                        .NmPortador = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = Reader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                ListaDeCartaoFidelidadeBO.Add(BO)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' Only the reader is closed here; the connection stays as the caller left it.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try
        Return ListaDeCartaoFidelidadeBO
    End Function
    ''' <summary>
    ''' Friend counterpart of Obter. It rejects 0 the same way but leaves opening and closing the
    ''' connection to the caller.
    ''' </summary>
    Friend Function _obter(ByRef CdCartaoFidelidade As Integer) As CartaoFidelidadeBO
        If CdCartaoFidelidade = 0 Then
            Throw New Exception("Erro na consulta da CartaoFidelidade, não foi informado o código para pesquisa")
        End If
        Dim DAL As ICartaoFidelidadeDAL = FabricaDeDados.FabricarCartaoFidelidadeDAL
        Dim Reader As Common.DbDataReader
        Dim CartaoFidelidadeBO As CartaoFidelidadeBO = Nothing
        Try
            If Not _acessoPermitido("Consultar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para consultar")
            End If
            Reader = DAL._obter(BDados, CdCartaoFidelidade)
            ' Reads at most one row; the result stays Nothing when the reader is empty.
            If Reader.Read Then
                Dim BO As New CartaoFidelidadeBO(BDados)
                With BO
                    If Not Reader("Cd_CartaoFidelidade") Is DBNull.Value Then
                        .CdCartaoFidelidade = Reader("Cd_CartaoFidelidade")
                    Else
                        .CdCartaoFidelidade = 0
                    End If
                    If Not Reader("Cd_ClienteFidelidade") Is DBNull.Value Then
                        .CdClienteFidelidade = Reader("Cd_ClienteFidelidade")
                    Else
                        .CdClienteFidelidade = 0
                    End If
                    If Not Reader("Ic_Sincronizado") Is DBNull.Value Then
                        .IcSincronizado = Reader("Ic_Sincronizado")
                    Else
                        .IcSincronizado = False
                    End If
                    If Not Reader("Nm_Portador") Is DBNull.Value Then
                        .NmPortador = Reader("Nm_Portador")
                    Else
                        .NmPortador = String.Empty
                    End If
                    If Not Reader("Nm_Pessoa") Is DBNull.Value Then
                        .NmPessoa = Reader("Nm_Pessoa")
                    Else
                        .NmPessoa = String.Empty
                    End If
                    If Not Reader("No_CheckSum") Is DBNull.Value Then
                        .NoCheckSum = Reader("No_CheckSum")
                    Else
                        .NoCheckSum = 0
                    End If
                End With
                CartaoFidelidadeBO = BO
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
        End Try
        Return CartaoFidelidadeBO
    End Function
#End Region

#Region "Métodos CRUD"
    ''' <summary>
    ''' Saves a batch of records in one new transaction. Only records whose FoiAtualizado is true
    ''' are saved, so for a list of three where only the second changed, _salvar runs once. If any
    ''' save throws, Complete is skipped and disposing the scope rolls back every save in the batch.
    ''' </summary>
    Public Sub Salvar(ByRef CartaoFidelidadeBO As List(Of CartaoFidelidadeBO))
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            ' The permission check runs outside the scope. The connection is closed here and
            ' reopened inside the scope so that the connection used for the saves is opened within
            ' the new transaction.
            BDados.FecharConexao()
            ' RequiresNew starts a transaction of its own even when the caller already has an
            ' ambient one, so this batch commits or rolls back independently.
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each BO As CartaoFidelidadeBO In CartaoFidelidadeBO
                    If BO.FoiAtualizado Then
                        ' Each record is rebound to this class's BancoDeDados before _salvar, so
                        ' it writes through the connection opened inside the scope.
                        BO.DefinirBDados(BDados)
                        BO._salvar()
                    End If
                Next
                ' Reached only after every selected record saved without error.
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the connection after the scope is disposed, whether the transaction completed
            ' or not.
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record form of the batch save. FoiAtualizado is not checked here, so _salvar always
    ''' runs.
    ''' </summary>
    Public Sub Salvar(ByRef CartaoFidelidadeBO As CartaoFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para salvar")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CartaoFidelidadeBO.DefinirBDados(BDados)
                CartaoFidelidadeBO._salvar()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Creates an empty record bound to BDados after an "Incluir" permission check. Nothing is
    ''' written to the database, and the connection is closed again before the caller fills the
    ''' record in.
    ''' </summary>
    Public Function Novo() As CartaoFidelidadeBO
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            Return New CartaoFidelidadeBO(BDados)
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Inserts one record without a TransactionScope and returns the Integer produced by the
    ''' record's _incluir.
    ''' </summary>
    Public Function Incluir(ByRef CartaoFidelidade As CartaoFidelidadeBO) As Integer
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Incluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Incluir")
            End If
            CartaoFidelidade.DefinirBDados(BDados)
            Return CartaoFidelidade._incluir
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Function
    ''' <summary>
    ''' Updates one record through its _alterar after an "Alterar" check, with no TransactionScope.
    ''' </summary>
    Public Sub Alterar(ByRef CartaoFidelidade As CartaoFidelidadeBO)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Alterar") Then
                Throw New ErroGenericoException("Usuário não tem permissão para Alterar")
            End If
            CartaoFidelidade.DefinirBDados(BDados)
            CartaoFidelidade._alterar()
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every record in the list, whatever its FoiAtualizado value, within one RequiresNew
    ''' transaction. If one _excluir fails, none of the deletes in the batch commit.
    ''' </summary>
    Public Sub Excluir(ByRef CartaoFidelidadeBO As List(Of CartaoFidelidadeBO), Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                For Each BO As CartaoFidelidadeBO In CartaoFidelidadeBO
                    BO.DefinirBDados(BDados)
                    BO._excluir()
                Next
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
    ''' <summary>
    ''' Single-record delete using the same close, reopen and scope sequence as the batch form.
    ''' </summary>
    Public Sub Excluir(ByRef CartaoFidelidadeBO As CartaoFidelidadeBO, Optional ByVal IcSincronizando As Boolean = False)
        Try
            BDados.AbrirConexao()
            If Not _acessoPermitido("Excluir") Then
                Throw New ErroGenericoException("Usuário não tem permissão para excluir")
            End If
            BDados.FecharConexao()
            Using Transacao As New Transactions.TransactionScope(Transactions.TransactionScopeOption.RequiresNew)
                BDados.AbrirConexao()
                CartaoFidelidadeBO.DefinirBDados(BDados)
                CartaoFidelidadeBO._excluir()
                Transacao.Complete()
            End Using
        Catch ex As Exception
            Throw ex
        Finally
            BDados.FecharConexao()
        End Try
    End Sub
#End Region
#Region "Metodos Private"
    ''' <summary>
    ''' Resolves the user through Contexto._obterUsuario on BDados first, which is why every public
    ''' caller opens the connection before calling it. The return value is then decided by dsMetodo
    ''' alone: each of the five listed operation names gives True.
    ''' </summary>
    Private Function _acessoPermitido(ByVal dsMetodo As String) As Boolean
        Dim _retorno As Boolean = False
        Dim UsuarioBO As UsuarioBO = Contexto._obterUsuario(usuarioVO, Me.BDados)
        Select Case dsMetodo
            Case "Consultar"
                _retorno = True
            Case "Incluir"
                _retorno = True
            Case "Alterar"
                _retorno = True
            Case "Excluir"
                _retorno = True
            Case "Impremir"
                _retorno = True
            Case Else
                ' An operation name outside the list throws instead of returning False. Passing
                ' "Listar", for example, raises ErroGenericoException with that name in the
                ' message.
                Throw New ErroGenericoException(String.Format("O usuário não tem permissão para modulo  : {0}", dsMetodo & " procure o suporte técnico"))
        End Select
        Return _retorno
    End Function
#End Region

End Class
